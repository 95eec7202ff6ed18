' Builds the status note shown under the invoice grid, finds and focuses grid rows, composes the
' SQL for the invoice lines and their totals, and drives a lazily loaded item-image column. The
' three Get…DataAsync functions each send two queries, lines first and totals second, built by
' BuildFillGridQuery and BuildFillGridTotalsQuery. The single-row and new-rows variants narrow
' only the lines query, so the totals always cover the whole invoice. The image column depends on
' state shared between handlers: _itemImageViewLoader, its ApplyPending flag and
' _invoiceItemImageAdjustQueued. Grid, data-source and layout events queue one deferred adjust,
' CustomUnboundColumnData reads cached bytes, and ApplyInvoiceItemImages refreshes the grid once
' no editor is open.
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' Has two modes set by Sheet_StopFatoraHaraka. With it off, it shows a summary of the amounts
    ''' paid for form types 1 and 3 when TreeID is zero, and clears the note otherwise. With it on,
    ''' for form types 1 to 4, it reports whether a linked non-deleted document exists, in red or
    ''' green. With it on and any other form type, the text is left unchanged. is_Dirty is cleared
    ''' in every case.
    ''' </summary>
    Public Sub SetFatoraGridNote()
        If CBool(Sheet_StopFatoraHaraka) = False Then

            ' Color.Empty with UseForeColor False returns the note to its default colour, undoing
            ' the red or green set by the other branch.
            VelratoWorkspaceThemeHelper.ApplySemanticForeground(FatoraGridNote, Drawing.Color.Empty)
            FatoraGridNote.Properties.Appearance.Options.UseForeColor = False
            If OBJ.ToDec(TreeID.Text) = 0 AndAlso (FormType_Number = 1 Or FormType_Number = 3) Then

            ' An account ID of zero gives an empty name without running a query; the same holds
            ' for the second account below.
            Dim TreeName As String = If(OBJ.ToDec(TreeID_Khazena.Text) = 0, "", OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_Khazena.Text), "TreeName"))
            Dim TreeName_Card As String = If(OBJ.ToDec(TreeID_Card.Text) = 0, "", OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_Card.Text), "TreeName"))

            ' The two segments are joined into one line, each holding an account name from TblTree
            ' and an amount passed through OBJ.ToDec with the "n3" format.
            Dim NoteKhazena As String = "المدفوع نقداً - " & TreeName & ": [ " & OBJ.ToDec(CurrFatoraAlmadfo.Text, "n3") & " ] "
            Dim NoteKard As String = "  |  المدفوع مصرف - " & TreeName_Card & ": [ " & OBJ.ToDec(CurrFatoraAlmadfoCard.Text, "n3") & " ] "
            FatoraGridNote.Text = NoteKhazena & NoteKard

            Else
                FatoraGridNote.Text = ""
            End If
        ElseIf CBool(Sheet_StopFatoraHaraka) = True And (FormType_Number = 1 Or FormType_Number = 4 Or FormType_Number = 2 Or FormType_Number = 3) Then


            Dim FID As Integer = 0
            Dim DType As Integer = 0

            ' Sorting by FatoraID DESC puts the newest linked document first, so Rows(0) below is
            ' the latest one. Deleted rows (Del=1) are excluded.
            Dim Query As String = "SELECT FatoraID, DocumentType FROM TblFatora WHERE FatoraPayShraID=" & OBJ.ToDec(FatoraID.Text) & " AND FatoraDocumentType=" & DocumentType_Sheet & " AND Del<>1 " &
                                  "ORDER BY FatoraID DESC"
            Dim DT As DataTable = OBJ.GetDataTable(Query)
            If IsNothing(DT) = False Then
                If DT.Rows.Count > 0 Then
                    ' Only the first row is read; any older linked documents are ignored.
                    FID = OBJ.ToDec(DT.Rows(0)("FatoraID"))
                    DType = OBJ.ToDec(DT.Rows(0)("DocumentType"))


                End If
            End If

            Dim ActionText As String = ""
            ' The outer condition limits FormType_Number to 1 to 4, so one of these two texts is
            ' always chosen.
            If (FormType_Number = 1 Or FormType_Number = 3) Then
                ActionText = "صــرف"
            ElseIf (FormType_Number = 2 Or FormType_Number = 4) Then
                ActionText = "إستـلام"
            End If

            ' A FatoraID of 0 counts as no linked document, even when a row came back.
            If IsNothing(DT) OrElse DT.Rows.Count = 0 OrElse FID = 0 Then
                VelratoWorkspaceThemeHelper.ApplySemanticForeground(FatoraGridNote, Drawing.Color.Red)
                FatoraGridNote.Properties.Appearance.Options.UseForeColor = True

                FatoraGridNote.Text = "لـم يتم " & ActionText & " الفاتورة!!. يرجى التأكد"
            Else

                VelratoWorkspaceThemeHelper.ApplySemanticForeground(FatoraGridNote, Drawing.Color.Green)
                FatoraGridNote.Properties.Appearance.Options.UseForeColor = True

                ' The name shown comes from TblSheet, using the DocumentType of the linked
                ' document rather than this form's type.
                Dim TypeName As String = OBJ.GetValue("SELECT SheetName FROM TblSheet WHERE SheetID=" & DType, "SheetName")

                FatoraGridNote.Text = "تم " & ActionText & " الإصناف في [ " & TypeName & "  " & "رقم: " & FID & " ]"

            End If



        End If

        is_Dirty = False

    End Sub

    ''' <summary>
    ''' There are two paths. The fast path runs only when the InvoiceEntryFocusRowOnce switch is on,
    ''' the sheet is POS or restaurant, a trace ID exists and MultiSelect is already on. It batches
    ''' the selection inside BeginSelection/EndSelection and raises the selection handler once.
    ''' Every other case uses the slow path below, which switches MultiSelect off while selecting.
    ''' </summary>
    Private Sub FocusRowByID(idNumber As Long)

        If VelratoStartupPerformanceSwitches.InvoiceEntryFocusRowOnce AndAlso
               (Sheet_Fatora_POS = 1 OrElse Sheet_Fatora_Resturant = 1) Then

            If _invoiceEntryTraceID IsNot Nothing AndAlso
               GridView1.OptionsSelection.MultiSelect Then
                MarkInvoiceEntryGap("before-row-focus")

                Dim handle As Integer = GridView1.LocateByValue("IDNumber", idNumber)

                ' The flag is set for the whole batch and reset in Finally, so an exception cannot
                ' leave it True.
                _cashierRowSelectionInProgress = True
                Try
                    GridView1.BeginSelection()
                    Try
                        If handle >= 0 Then
                            ' The clear and select calls are skipped when the target is already
                            ' the only selected row, which avoids needless selection churn.
                            If GridView1.SelectedRowsCount <> 1 OrElse
                               Not GridView1.IsRowSelected(handle) Then
                                GridView1.ClearSelection()
                                GridView1.SelectRow(handle)
                            End If

                            GridView1.FocusedRowHandle = handle
                            GridView1.MakeRowVisible(handle)
                        Else
                            ' When the ID is not found, the selection is cleared and focus moves
                            ' to the last row.
                            GridView1.ClearSelection()
                            GridView1.MoveLast()
                        End If
                    Finally
                        GridView1.EndSelection()
                    End Try
                Finally
                    _cashierRowSelectionInProgress = False
                End Try

                ' The handler is called directly with Nothing arguments after EndSelection, so it
                ' runs once on the final selection; it must accept a null sender and e.
                GridView1_SelectionChanged(Nothing, Nothing)
                MarkInvoiceEntryGap("row-focus")

                Return
            End If

        End If

        ' With MultiSelect off, SelectRow leaves only the target selected. The last line always
        ' sets MultiSelect back to True, whatever it was on entry.
        GridView1.ClearSelection()
        GridView1.OptionsSelection.MultiSelect = False

        ' LocateByValue returns a negative handle when no row has this IDNumber.
        Dim rowHandle As Integer = GridView1.LocateByValue("IDNumber", idNumber)

        If rowHandle >= 0 Then
            GridView1.ClearSelection()

            GridView1.FocusedRowHandle = rowHandle
            GridView1.SelectRow(rowHandle)
            GridView1.MakeRowVisible(rowHandle)
        Else
            GridView1.MoveLast()
        End If
        GridView1.OptionsSelection.MultiSelect = True
    End Sub
    ''' <summary>
    ''' Scans from the bottom up, so the last row with this IDNumber wins. An ID of 0 and no match
    ''' both return 0, the same value as the first row's handle.
    ''' </summary>
    Private Function GetLastGridRowHandleByIDNumber(TempIDNumber As Long) As Integer
        If TempIDNumber = 0 Then
            Return 0
        End If

        For RowH As Integer = GridView1.RowCount - 1 To 0 Step -1
            ' The match goes through the column's display text converted by OBJ.ToDec, not through
            ' the stored cell value.
            If OBJ.ToDec(GridView1.GetRowCellDisplayText(RowH, colIDNumber)) = TempIDNumber Then
                Return RowH
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Finds the bottom-most row with both the given item and unit, skipping rows for which
    ''' IsMarbleLine is true. For example, if rows 0 and 3 both hold item 5 with unit 2, it returns
    ''' 3. A zero item or unit, or no match, returns 0.
    ''' </summary>
    Private Function GetLastGridRowHandleByItemAndUnit(TempItemID As Long, TempUnitID As Long) As Integer
        If TempItemID = 0 OrElse TempUnitID = 0 Then
            Return 0
        End If

        For RowH As Integer = GridView1.RowCount - 1 To 0 Step -1
            If Not IsMarbleLine(CLng(OBJ.ToDec(GridView1.GetRowCellValue(RowH, "IDNumber")))) AndAlso
               OBJ.ToDec(GridView1.GetRowCellDisplayText(RowH, colItemID)) = TempItemID AndAlso
               OBJ.ToDec(GridView1.GetRowCellDisplayText(RowH, colUnitID)) = TempUnitID Then
                Return RowH
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Query is appended after the WHERE filters, so it must be empty or start with " AND".
    ''' TarkebaNisbaQuery is placed after the last select column and before FROM, so a non-empty
    ''' value must start with a comma. All values are concatenated into the SQL text.
    ''' </summary>
    Private Function BuildFillGridQuery(Query As String, TarkebaNisbaQuery As String,
                                        TempFatoraID As Long, TempDocumentType As Integer,
                                        Optional includePrintImage As Boolean = False) As String

        ' Image bytes are read only for printing; otherwise a typed NULL keeps the ItemImage
        ' column in the result, and the grid gets its images through the unbound column.
        Dim printImageText = "CAST(NULL AS varbinary(max)) AS ItemImage"
        If includePrintImage Then
            printImageText = "c.ItemImage AS ItemImage"
        End If

        Return "SELECT " &
               "ROW_NUMBER() OVER (ORDER BY b.IDNumber ASC) AS GridIndex, " &
               "b.IDNumber, " &
               "FORMAT(b.SlahiaDate, 'yyyy-MM-dd') AS SlahiaDate, " &
               "(ISNULL(b.ItemName, c.ItemName) + ' ' + ISNULL(b.ItemAledafat, '')) AS ItemName, " &
               "ISNULL(NULLIF(b.CysarexBarcode, ''), c.DefultItemBarcode) AS DefultItemBarcode, " &
               "c.ItemSar AS ItemSarPay, " &
               "c.ItemSarJ AS ItemSarPayJ, " &
               "c.ItemSarJJ AS ItemSarPayJJ, " &
               "b.*, " &
               "b.Kmia/" & "NULLIF(" & "(SELECT MAX(mu.UnitKmia) FROM TblUnity mu WHERE mu.ItemID=b.ItemID AND mu.UnitKmia>0),0" & ")" & " AS DisplayMaxUnitKmia, " &
               "c.ItemType AS ExpenseItemType, " &
               If(SilaMarbleRuntime.SchemaAvailable(OBJ.SQLconn.ConnectionString), "COALESCE(NULLIF(b.MarbleUnitName,N''),d.UnitName) AS UnitName, ", "d.UnitName, ") &
               If(SilaMarbleRuntime.SchemaAvailable(OBJ.SQLconn.ConnectionString), "CASE WHEN EXISTS(SELECT 1 FROM TblMarbleGroup mg WHERE mg.FatoraID=b.FatoraID AND mg.DocumentType=b.DocumentType AND mg.MaterialLineID=b.IDNumber AND mg.Del=0) THEN 1 ELSE 0 END AS MarbleBaseLine, ", "CAST(0 AS int) AS MarbleBaseLine, ") &
               If(SilaMarbleRuntime.WasteSchemaAvailable(OBJ.SQLconn.ConnectionString), "c.MarbleWastePercent AS MarbleWastePercent, ", "CAST(NULL AS decimal(9,4)) AS MarbleWastePercent, ") &
               "e.StoreName, " &
               "ISNULL(legacy.LegacyGroupName,N'') AS ItemGroup, " &
               "ISNULL(legacy.LegacyClassificationName,N'') AS ItemAltasnef, " &
               "c.ItemCode, " &
               "REPLACE(ISNULL(categoryPath.FullPath,N''),N' / ',N' \ ') AS ItemCategory, " &
               "c.ItemAlwasf, " &
               "c.ItemSar, " &
               "c.ItemHasSerialNumber, " &
               "c.ItemPartNumber, " &
               "c.ItemModel, " &
               "c.ItemSecondName, " &
               "c.ItemMadeYear, " &
               "c.ItemStoreName, " &
               "c.ItemAlraqmAltejary, " &
               "c.ItemCarName, " &
               "c.ItemCarModel, " &
               "c.ItemGlassType, " &
               "c.ItemGlassColor, " &
               "c.ItemAlmaqas, " &
               "c.CarIDNo, " &
               "c.ItemOnPay, " &
               "c.SmartDeviceID, " &
               printImageText & ", " &
               "c.ItemCurrID, " &
               "ISNULL(f.CurrName, '') AS ItemCurrName " &
               TarkebaNisbaQuery & " FROM TblFatora a " &
               "JOIN TblFatoraHaraka b ON ( a.FatoraID=b.FatoraID AND b.DocumentType=" & TempDocumentType & " ) " &
               "JOIN TblItem c ON b.ItemID=c.ItemID " &
               "LEFT JOIN TblItemCategory cat ON cat.CategoryID=c.ItemCategoryID " &
               "LEFT JOIN ViewItemCategoryPath categoryPath ON categoryPath.CategoryID=c.ItemCategoryID " &
               "LEFT JOIN TblItemLegacyTaxonomy legacy ON legacy.ItemID=c.ItemID " &
               "JOIN TblUnity d ON b.UnitID=d.UnitID " &
               "LEFT JOIN TblStore e ON b.StoreID=e.StoreID " &
               "LEFT JOIN TblCurrency f ON c.ItemCurrID=f.CurrID " &
               "WHERE a.FatoraID=" & TempFatoraID & " AND a.DocumentType=" & TempDocumentType &
               " AND ( HideRow Is NULL OR HideRow=0 ) " & Query &
               " ORDER BY b.IDNumber ASC"
    End Function

    ''' <summary>
    ''' Uses the same FatoraID, DocumentType, HideRow and Query filters as the lines query. A row
    ''' with a NULL InventoryCostTotal adds ItemCost * Kmia instead; for example, cost 2.5 and Kmia
    ''' 4 add 10. Because there is no GROUP BY, one row always comes back; with no lines, ItemCount
    ''' is 0 and the sums are NULL. FatoraTotalMasrof adds the non-deleted TblEsal amounts linked to
    ''' this invoice.
    ''' </summary>
    Private Function BuildFillGridTotalsQuery(Query As String, TempFatoraID As Long, TempDocumentType As Integer) As String
        Return "SELECT " &
               "SUM(b.Sum) AS FatoraTotal, " &
               "SUM(COALESCE(b.InventoryCostTotal,b.ItemCost * b.Kmia)) AS FatoraTotalCost," &
               "SUM(b.FatoraKmia) AS TotalPCs," &
               "COUNT(b.IDNumber) AS ItemCount," &
               "(SELECT TOP 1 CurrFatoraAlkhasm FROM TblFatora WHERE FatoraID = " & TempFatoraID & " AND DocumentType = " & TempDocumentType & ") AS CurrFatoraAlkhasm," &
               "(SELECT SUM(EsalAlQema) FROM TblEsal WHERE FatoraMasrofID = " & TempFatoraID & " AND FatoraType = " & TempDocumentType & " AND Del <> 1) AS FatoraTotalMasrof " &
               "FROM TblFatoraHaraka b " &
               " WHERE b.FatoraID = " & TempFatoraID &
               "    AND b.DocumentType = " & TempDocumentType &
               "    AND (b.HideRow = 0 OR b.HideRow IS NULL) " &
               Query
    End Function

    ''' <summary>
    ''' Creates everything once, on the first call. The picture repository is registered with
    ''' GridControl1 and bound to the column before the loader is built with ApplyInvoiceItemImages
    ''' as its callback.
    ''' </summary>
    Private Function EnsureInvoiceItemImageLoader() As VelratoItemImageViewLoader
        If _itemImageViewLoader Is Nothing Then
            _invoiceItemImageRepository = New RepositoryItemPictureEdit()
            _invoiceItemImageRepository.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze
            _invoiceItemImageRepository.ReadOnly = True
            _invoiceItemImageRepository.ShowMenu = False
            _invoiceItemImageRepository.NullText = " "
            GridControl1.RepositoryItems.Add(_invoiceItemImageRepository)
            ReassertInvoiceItemImageColumnBinding()

            _itemImageViewLoader = New VelratoItemImageViewLoader(GridView1, colItemImage, "ItemID", AddressOf ApplyInvoiceItemImages, True)
        End If

        Return _itemImageViewLoader
    End Function

    ''' <summary>
    ''' A restored layout can overwrite the image column's field name or editor. This puts back the
    ''' unbound Object type, the fixed field name and the repository editor. It also hides any other
    ''' column bound to the raw ItemImage query field, so the image is not shown twice.
    ''' </summary>
    Private Sub ReassertInvoiceItemImageColumnBinding()
        colItemImage.UnboundType = DevExpress.Data.UnboundColumnType.Object
        If Not String.Equals(colItemImage.FieldName, InvoiceItemImageUnboundFieldName, StringComparison.Ordinal) Then
            colItemImage.FieldName = InvoiceItemImageUnboundFieldName
        End If
        If _invoiceItemImageRepository IsNot Nothing Then
            colItemImage.ColumnEdit = _invoiceItemImageRepository
        End If

        Dim hiddenImageColumn = GridView1.Columns.ColumnByFieldName("ItemImage")
        If hiddenImageColumn IsNot Nothing AndAlso
           hiddenImageColumn IsNot colItemImage AndAlso
           hiddenImageColumn.Visible Then
            hiddenImageColumn.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' A RefreshData while a cell editor is open would disturb the edit. In that case only the
    ''' visible image cells are redrawn and ApplyPending is set, so InvoiceItemImageHiddenEditor can
    ''' finish the refresh once the editor closes.
    ''' </summary>
    Private Sub ApplyInvoiceItemImages()
        If IsDisposed OrElse Disposing OrElse _itemImageViewLoader Is Nothing OrElse Not colItemImage.Visible OrElse GridControl1.IsDisposed Then
            Return
        End If

        If GridView1.ActiveEditor IsNot Nothing Then
            _itemImageViewLoader.ApplyPending = True
            RefreshVisibleInvoiceImageCells()
            Return
        End If

        _itemImageViewLoader.ApplyPending = False
        GridView1.RefreshData()
    End Sub

    Private Sub RefreshVisibleInvoiceImageCells()
        ' Walks from the top visible row and stops at the first row that is scrolled out of view.
        ' Negative handles, such as group rows, are skipped.
        For visibleIndex = Math.Max(0, GridView1.TopRowIndex) To GridView1.RowCount - 1
            Dim rowHandle = GridView1.GetVisibleRowHandle(visibleIndex)
            If rowHandle < 0 Then
                Continue For
            End If
            If GridView1.IsRowVisible(rowHandle) = RowVisibleState.Hidden Then
                Exit For
            End If
            GridView1.RefreshRowCell(rowHandle, colItemImage)
        Next
    End Sub

    ''' <summary>
    ''' Runs only when an apply was deferred by ApplyInvoiceItemImages. BeginInvoke delays the apply
    ''' until the editor has fully closed; exceptions from posting are swallowed.
    ''' </summary>
    Private Sub InvoiceItemImageHiddenEditor(sender As Object, e As EventArgs) Handles GridView1.HiddenEditor
        If _itemImageViewLoader Is Nothing OrElse Not _itemImageViewLoader.ApplyPending OrElse IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then
            Return
        End If

        Try
            BeginInvoke(CType(Sub()
                                  If Not IsDisposed AndAlso Not Disposing Then
                                      ApplyInvoiceItemImages()
                                  End If
                              End Sub, MethodInvoker))
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Fills only get-data requests for the image column. A cache hit returns the bytes, or leaves
    ''' the cell empty when the cached entry is Nothing, and requests nothing more. A miss asks the
    ''' loader to fetch the visible images, and the cell stays blank until the callback refreshes
    ''' it.
    ''' </summary>
    Private Sub GridView1_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles GridView1.CustomUnboundColumnData
        If e.Column IsNot colItemImage OrElse Not e.IsGetData OrElse _itemImageViewLoader Is Nothing Then
            Return
        End If

        Dim rowView = TryCast(e.Row, DataRowView)
        If rowView Is Nothing OrElse Not rowView.Row.Table.Columns.Contains("ItemID") Then
            Return
        End If

        Dim imageBytes As Byte() = Nothing
        If _itemImageViewLoader.TryGetImage(CLng(OBJ.ToDec(rowView.Row("ItemID"))), imageBytes) Then
            If imageBytes IsNot Nothing Then
                e.Value = imageBytes
            End If
            Return
        End If

        _itemImageViewLoader.RequestVisibleImages()
    End Sub

    Private Sub InvoiceItemImageGridDataSourceChanged(sender As Object, e As EventArgs) Handles GridControl1.DataSourceChanged
        ' A new data source resets the loader's state, creating the loader on first use, then
        ' queues a height and visibility adjust.
        EnsureInvoiceItemImageLoader().OnDataSourceChanged()
        QueueInvoiceItemImageAdjust()
    End Sub

    Private Sub InvoiceItemImageGridChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged,
        GridView1.ColumnFilterChanged,
        GridView1.ColumnPositionChanged,
        GridView1.TopRowChanged
        QueueInvoiceItemImageAdjust()
    End Sub

    ''' <summary>
    ''' The flag allows only one queued adjust at a time, however many grid events fire. It is
    ''' cleared at the start of the posted delegate, so events raised during the adjust can queue
    ''' another one. It is also reset if BeginInvoke throws, so later calls are not blocked.
    ''' </summary>
    Private Sub QueueInvoiceItemImageAdjust()
        If _invoiceItemImageAdjustQueued OrElse IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then
            Return
        End If

        _invoiceItemImageAdjustQueued = True
        Try
            BeginInvoke(CType(Sub()
                                  _invoiceItemImageAdjustQueued = False
                                  If Not IsDisposed AndAlso Not Disposing Then
                                      InvoiceItemImageAdjust()
                                  End If
                              End Sub, MethodInvoker))
        Catch
            _invoiceItemImageAdjustQueued = False
        End Try
    End Sub

    Private Sub InvoiceItemImageAdjust()
        Dim loader = EnsureInvoiceItemImageLoader()
        ' The image column's row height follows GridMoveRowAutoHeightWanted for the current row
        ' count; the loader is then asked for the images now on screen.
        loader.ApplyImageColumnRowHeight(GridMoveRowAutoHeightWanted(GridView1.RowCount))
        loader.RequestVisibleImages()
    End Sub

    ''' <summary>
    ''' LayoutRestored is a shared event reached through the type, so the handler added here is
    ''' removed in the Disposed handler. Without that, the service would keep calling into a
    ''' disposed form.
    ''' </summary>
    Private Sub AttachInvoiceItemImageLayoutRestore(sender As Object, e As EventArgs) Handles MyBase.Load
        AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf InvoiceItemImageLayoutRestored
    End Sub

    Private Sub DetachInvoiceItemImageLayoutRestore(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf InvoiceItemImageLayoutRestored
        If _itemImageViewLoader IsNot Nothing Then
            _itemImageViewLoader.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Ignores restores of other views. Besides the queued adjust, a second posted delegate
    ''' re-creates the loader if needed, reasserts the column binding that the restored layout may
    ''' have replaced, and adjusts again.
    ''' </summary>
    Private Sub InvoiceItemImageLayoutRestored(restoredView As Object)
        If IsDisposed OrElse restoredView IsNot GridView1 Then
            Return
        End If

        QueueInvoiceItemImageAdjust()
        BeginInvoke(CType(Sub()
                               If Not IsDisposed AndAlso Not Disposing Then
                                   EnsureInvoiceItemImageLoader()
                                   ReassertInvoiceItemImageColumnBinding()
                                   InvoiceItemImageAdjust()
                               End If
                           End Sub, MethodInvoker))
    End Sub

    ''' <summary>
    ''' Scales InvoiceMinimumRowHeight from 96 DPI to the form's DPI; for example, 24 at 144 DPI
    ''' gives 36. It only raises RowHeight and never lowers it.
    ''' </summary>
    Private Sub ApplyInvoiceMinimumRowHeight()
        If GridView1 Is Nothing OrElse IsDisposed OrElse Disposing Then
            Return
        End If

        Dim minimumHeight = CInt(Decimal.Divide(InvoiceMinimumRowHeight * DeviceDpiOf(Me), 96))
        If GridView1.RowHeight < minimumHeight Then
            GridView1.RowHeight = minimumHeight
        End If
    End Sub

    ''' <summary>
    ''' Applied on load and again after each layout restore, because a restored layout can bring
    ''' back a smaller row height.
    ''' </summary>
    Private Sub AttachInvoiceMinimumRowHeight(sender As Object, e As EventArgs) Handles MyBase.Load
        ApplyInvoiceMinimumRowHeight()
        AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf InvoiceMinimumRowHeightLayoutRestored
    End Sub

    Private Sub DetachInvoiceMinimumRowHeight(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf InvoiceMinimumRowHeightLayoutRestored
    End Sub

    Private Sub InvoiceMinimumRowHeightLayoutRestored(restoredView As Object)
        If IsDisposed OrElse restoredView IsNot GridView1 Then
            Return
        End If

        ApplyInvoiceMinimumRowHeight()
    End Sub

    ''' <summary>
    ''' Always sends the lines query first and the totals query second. An integrated expense
    ''' document that already has an ID is read through ReadInvoiceGridWithSnapshotAsync; every
    ''' other case goes to the read-only loader with the connection string.
    ''' </summary>
    Private Function GetFillGridDataAsync(Query As String, TarkebaNisbaQuery As String,
                                          TempFatoraID As Long, TempDocumentType As Integer) As Task(Of DataSet)
        If IsIntegratedExpenseDocument AndAlso TempFatoraID > 0 Then
            Return ReadInvoiceGridWithSnapshotAsync(
                {
                    BuildFillGridQuery(Query, TarkebaNisbaQuery, TempFatoraID, TempDocumentType),
                    BuildFillGridTotalsQuery(Query, TempFatoraID, TempDocumentType)
                },
                TempFatoraID,
                TempDocumentType)
        End If

        Return VelratoReadOnlyDataLoader.ExecuteInvoiceDisplayReadAsync(
            {
                BuildFillGridQuery(Query, TarkebaNisbaQuery, TempFatoraID, TempDocumentType),
                BuildFillGridTotalsQuery(Query, TempFatoraID, TempDocumentType)
            },
            OBJ.SQLconn.ConnectionString,
            TempFatoraID,
            TempDocumentType)
    End Function

    ''' <summary>
    ''' Only the lines query is narrowed to one IDNumber; for example, 57 appends " AND
    ''' b.IDNumber=57". The totals still use the unnarrowed Query, so they cover the whole invoice.
    ''' The expense-document routing matches GetFillGridDataAsync.
    ''' </summary>
    Private Function GetFillGridSingleRowDataAsync(Query As String, TarkebaNisbaQuery As String,
                                                   TempFatoraID As Long, TempDocumentType As Integer,
                                                   TempIDNumber As Long) As Task(Of DataSet)
        Dim SingleRowQuery As String = Query & " AND b.IDNumber=" & OBJ.ToDec(TempIDNumber)

        If IsIntegratedExpenseDocument AndAlso TempFatoraID > 0 Then
            Return ReadInvoiceGridWithSnapshotAsync(
                {
                    BuildFillGridQuery(SingleRowQuery, TarkebaNisbaQuery, TempFatoraID, TempDocumentType),
                    BuildFillGridTotalsQuery(Query, TempFatoraID, TempDocumentType)
                },
                TempFatoraID,
                TempDocumentType)
        End If

        Return VelratoReadOnlyDataLoader.ExecuteInvoiceDisplayReadAsync(
            {
                BuildFillGridQuery(SingleRowQuery, TarkebaNisbaQuery, TempFatoraID, TempDocumentType),
                BuildFillGridTotalsQuery(Query, TempFatoraID, TempDocumentType)
            },
            OBJ.SQLconn.ConnectionString,
            TempFatoraID,
            TempDocumentType)
    End Function

    Private Function GetFillGridNewRowsDataAsync(Query As String, TarkebaNisbaQuery As String,
                                                 TempFatoraID As Long, TempDocumentType As Integer,
                                                 afterIDNumber As Long) As Task(Of DataSet)
        ' Invariant culture keeps the number free of group separators in the SQL text. This
        ' function has no snapshot branch and always uses the read-only loader.
        Dim NewRowsQuery As String =
            Query & " AND b.IDNumber>" & afterIDNumber.ToString(Globalization.CultureInfo.InvariantCulture)

        Return VelratoReadOnlyDataLoader.ExecuteInvoiceDisplayReadAsync(
            {
                BuildFillGridQuery(NewRowsQuery, TarkebaNisbaQuery, TempFatoraID, TempDocumentType),
                BuildFillGridTotalsQuery(Query, TempFatoraID, TempDocumentType)
            },
            OBJ.SQLconn.ConnectionString,
            TempFatoraID,
            TempDocumentType)
    End Function

    ''' <summary>
    ''' Returns the highest IDNumber among the bound table's rows that are not deleted, suitable as
    ''' afterIDNumber for GetFillGridNewRowsDataAsync. For example, live rows 10 and 12 plus a
    ''' deleted row 15 give 12. It returns 0 when the data source is not a DataTable, has no rows or
    ''' has no IDNumber column.
    ''' </summary>
    Private Function CurrentGridMaxIDNumber() As Long
        Dim dt As DataTable = TryCast(GridControl1.DataSource, DataTable)
        If dt Is Nothing OrElse dt.Rows.Count = 0 OrElse Not dt.Columns.Contains("IDNumber") Then
            Return 0
        End If

        Dim maxIDNumber As Long = 0
        For Each dr As DataRow In dt.Rows
            ' Deleted rows are skipped because reading a field of a deleted DataRow through its
            ' default version throws.
            If dr.RowState <> DataRowState.Deleted Then
                Dim idNumber As Long = OBJ.ToDec(dr("IDNumber"))
                If idNumber > maxIDNumber Then maxIDNumber = idNumber
            End If
        Next

        Return maxIDNumber
    End Function

End Class
