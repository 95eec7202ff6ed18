' Runs the item search dialog's lifecycle and input, and compares fresh search results with the
' rows already shown. Closing saves the remembered state and a reopen signature, then cancels
' pending loads. The next activation uses those fields to decide whether to keep the current rows
' or search again. Key and mouse handlers turn the focused grid row into ItemID and close the
' form. The helper functions let the grid skip rebinding when an identical result arrives under
' the same request signature. A time-limited pending-skip signature suppresses one
' typing-triggered auto-search.
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.Utils

Partial Public Class FrmSearchItem
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs the cheapest checks first: null tables, the same reference, row and column counts, and
    ''' column names (case-insensitive) with exact data types. It then checks the optional key
    ''' column in the first and last rows, and finally compares every cell through
    ''' AreCellValuesEqual. Two empty tables with the same schema count as identical.
    ''' </summary>
    Private Function AreTablesIdentical(existingTable As DataTable,
                                        newTable As DataTable,
                                        keyColumnName As String) As Boolean

        If existingTable Is Nothing OrElse newTable Is Nothing Then
            Return False
        End If

        If ReferenceEquals(existingTable, newTable) Then
            Return True
        End If

        If existingTable.Rows.Count <> newTable.Rows.Count Then
            Return False
        End If

        If existingTable.Columns.Count <> newTable.Columns.Count Then
            Return False
        End If

        For i As Integer = 0 To existingTable.Columns.Count - 1
            Dim existingColumn = existingTable.Columns(i)
            Dim newColumn = newTable.Columns(i)

            If Not String.Equals(existingColumn.ColumnName, newColumn.ColumnName, StringComparison.OrdinalIgnoreCase) Then
                Return False
            End If

            ' Compares the types by reference, so columns with the same name typed Int32 and Int64
            ' make the tables differ.
            If existingColumn.DataType IsNot newColumn.DataType Then
                Return False
            End If
        Next

        If Not String.IsNullOrWhiteSpace(keyColumnName) Then
            If Not existingTable.Columns.Contains(keyColumnName) OrElse
               Not newTable.Columns.Contains(keyColumnName) Then
                Return False
            End If

            ' The row counts already match, so lastIndex is also valid in newTable. A changed
            ' first or last key returns False before the full cell scan.
            If existingTable.Rows.Count > 0 Then
                If Not AreCellValuesEqual(existingTable.Rows(0)(keyColumnName), newTable.Rows(0)(keyColumnName)) Then
                    Return False
                End If

                Dim lastIndex As Integer = existingTable.Rows.Count - 1
                If Not AreCellValuesEqual(existingTable.Rows(lastIndex)(keyColumnName), newTable.Rows(lastIndex)(keyColumnName)) Then
                    Return False
                End If
            End If
        End If

        ' Cells are compared by position, which is sound only because column order and names were
        ' verified above.
        For rowIndex As Integer = 0 To existingTable.Rows.Count - 1
            For columnIndex As Integer = 0 To existingTable.Columns.Count - 1
                If Not AreCellValuesEqual(existingTable.Rows(rowIndex)(columnIndex), newTable.Rows(rowIndex)(columnIndex)) Then
                    Return False
                End If
            Next
        Next

        Return True
    End Function

    ''' <summary>
    ''' Rebinding is skipped only when two things hold: the current fill request has the same
    ''' signature as the last applied one, and the grid is already bound to a DataTable identical to
    ''' the new one. A grid with no DataTable data source always rebinds.
    ''' </summary>
    Private Function ShouldSkipGridRebind(gridControl As DevExpress.XtraGrid.GridControl,
                                          newTable As DataTable,
                                          keyColumnName As String) As Boolean
        If Not String.Equals(_fillGridRequestSignature, _lastAppliedRequestSignature, StringComparison.Ordinal) Then
            Return False
        End If

        Dim existingTable As DataTable = TryCast(gridControl.DataSource, DataTable)
        If existingTable Is Nothing Then
            Return False
        End If

        Return AreTablesIdentical(existingTable, newTable, keyColumnName)
    End Function

    ''' <summary>
    ''' Arms a one-shot skip that expires at now plus the typing delay plus 150 ms. For example, an
    ''' editor delay of 400 gives a 550 ms window. The 150 ms margin lets the delayed
    ''' EditValueChanged search still land inside the window. SearchTypingDelayMilliseconds is used
    ''' when the editor has no positive delay.
    ''' </summary>
    Private Sub MarkPendingAutoSearchSkip(requestSignature As String)
        _pendingAutoSearchSkipSignature = requestSignature

        Dim delay As Integer = SearchTypingDelayMilliseconds
        If ItemName IsNot Nothing AndAlso ItemName.Properties IsNot Nothing AndAlso ItemName.Properties.EditValueChangedDelay > 0 Then
            delay = ItemName.Properties.EditValueChangedDelay
        End If

        _pendingAutoSearchSkipUtc = Date.UtcNow.AddMilliseconds(delay + 150)
    End Sub

    ''' <summary>
    ''' Returns True at most once per mark, because a match clears the mark. An expired mark is
    ''' cleared and ignored. A non-matching signature inside the window leaves the mark armed for a
    ''' later matching request.
    ''' </summary>
    Private Function ShouldSkipPendingAutoSearch(requestSignature As String) As Boolean
        If String.IsNullOrWhiteSpace(_pendingAutoSearchSkipSignature) Then
            Return False
        End If

        If Date.UtcNow > _pendingAutoSearchSkipUtc Then
            _pendingAutoSearchSkipSignature = String.Empty
            _pendingAutoSearchSkipUtc = Date.MinValue
            Return False
        End If

        If Not String.Equals(_pendingAutoSearchSkipSignature, requestSignature, StringComparison.Ordinal) Then
            Return False
        End If

        _pendingAutoSearchSkipSignature = String.Empty
        _pendingAutoSearchSkipUtc = Date.MinValue
        Return True
    End Function

    ''' <summary>
    ''' The remembered state and reopen signature are captured before timers stop and fields change.
    ''' _reopenRowsCurrent is True only when the grid has rows and the last applied request matches
    ''' the current reopen signature, and Activated reads it on the next show.
    ''' </summary>
    Private Sub FrmFatora_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            CaptureRememberedState()
            _lastReopenRequestSignature = BuildCurrentReopenRequestSignature()
            _reopenRowsCurrent = GridView1.RowCount > 0 AndAlso
                String.Equals(_lastAppliedRequestSignature, _lastReopenRequestSignature, StringComparison.Ordinal)
            _keepFocusOnNextBind = False
            _stockLookupTimer.Stop()
            _reopenRefreshTimer.Stop()
            StoreName.Text = _workStoreName
            ' _isFormClosing is set before cancelling the loads, so the reopen timer tick can see
            ' the flag and do nothing.
            _isFormClosing = True
            If _itemFilterLoadCTS IsNot Nothing Then
                _itemFilterLoadCTS.Cancel()
            End If
            If _itemFilterSelectionCTS IsNot Nothing Then
                _itemFilterSelectionCTS.Cancel()
            End If
            CancelFillGridRequest()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads _isFormClosing before ResetReusableDialogState runs, so a reopen after a close is
    ''' detected from the value the close left behind.
    ''' </summary>
    Private Sub FrmSearchItem_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Dim wasFormClosing As Boolean = _isFormClosing
        ResetReusableDialogState()
        If wasFormClosing Then
            InitializeStockLookup()
            ' The existing rows are reused only if rows remain, they were current at close, and
            ' the reopen signature is unchanged. Otherwise the grid is cleared and searched again.
            ' Both branches keep focus on the next bind.
            If GridView1.RowCount > 0 AndAlso _reopenRowsCurrent AndAlso
               String.Equals(BuildCurrentReopenRequestSignature(), _lastReopenRequestSignature, StringComparison.Ordinal) Then
                _keepFocusOnNextBind = True
            Else
                _keepFocusOnNextBind = True
                GridControl1.DataSource = Nothing
                SearchItem(False)
            End If
        End If
        ' Clears any item chosen in an earlier session, so a reopened dialog never returns a stale
        ' selection.
        ItemID = 0
        ' _openRestorePending is set by VisibleChanged and consumed only once here.
        Dim reopenAfterClose As Boolean = _openRestorePending
        _openRestorePending = False

        ' Text passed in by the caller is placed in ItemName with the caret at its end. When
        ' SearchWithOutEnter is 1, setting the text raises EditValueChanged, which starts the
        ' search itself, so the explicit call is skipped to avoid a second search.
        If reopenAfterClose AndAlso Not String.IsNullOrEmpty(PendingSearchText) AndAlso FormLoadOk Then
            Dim pendingText As String = PendingSearchText
            PendingSearchText = Nothing
            ItemName.Select()
            ItemName.Text = pendingText
            ItemName.SelectionStart = pendingText.Length
            If ProgDr Is Nothing OrElse OBJ.ToDec(ProgDr("SearchWithOutEnter"), Nothing) <> 1 Then
                SearchItem(False)
            End If
        ElseIf reopenAfterClose AndAlso FormLoadOk AndAlso GridView1.RowCount > 0 AndAlso RememberedStateKeyForSession() IsNot Nothing Then
            ' Reopen: restore search text/focus immediately,
            ' then refresh rows on the next timer tick so the dialog stays responsive.
            RestoreSearchCursor()
            _keepFocusOnNextBind = True
            _reopenRefreshTimer.Stop()
            ' The deferred refresh starts only when the kept rows are stale, so an unchanged
            ' reopen does no database work.
            If Not _reopenRowsCurrent OrElse Not String.Equals(BuildCurrentReopenRequestSignature(), _lastReopenRequestSignature, StringComparison.Ordinal) Then
                _reopenRefreshTimer.Start()
            End If
        Else
            ' On a plain open, all the text is selected so that typing replaces the previous
            ' query.
            ItemName.Select()
            ItemName.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' Acts as a one-shot: it stops itself first and then refreshes, unless the form is closing or
    ''' being disposed.
    ''' </summary>
    Private Sub ReopenRefreshTimer_Tick(sender As Object, e As EventArgs) Handles _reopenRefreshTimer.Tick
        _reopenRefreshTimer.Stop()
        If _isFormClosing OrElse IsDisposed OrElse Disposing Then
            Return
        End If

        RefreshRowsAfterReopen()
    End Sub

    ''' <summary>
    ''' Every time the dialog becomes visible, the state is reset and the next Activated is marked
    ''' to perform the reopen restore.
    ''' </summary>
    Private Sub FrmSearchItem_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Visible Then
            ResetReusableDialogState()
            _openRestorePending = True
        End If
    End Sub

    Private Sub BtnEnter_Click(sender As Object, e As EventArgs) Handles BtnEnter.Click
        SearchItem(False)
        ItemName.Select()
    End Sub

    ''' <summary>
    ''' Enter starts a search, and keys are ignored until the form finishes loading.
    ''' </summary>
    Private Sub ItemName_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemName.KeyDown
        Try
            If FormLoadOk = False Then
                Exit Sub
            End If

            If e.KeyCode = Keys.Enter Then
                SearchItem(False)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchItem.ItemName_KeyDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Typing cancels keep-focus and any pending reopen refresh, so a deferred refresh cannot
    ''' overwrite the typed query. With SearchWithOutEnter set to 1, each edit triggers the
    ''' typing-mode search.
    ''' </summary>
    Private Sub ItemName_EditValueChanged(sender As Object, e As EventArgs) Handles ItemName.EditValueChanged
        If FormLoadOk = False Then Exit Sub

        _keepFocusOnNextBind = False
        _reopenRefreshTimer.Stop()

        If ProgDr("SearchWithOutEnter") = 1 Then
            SearchItem(True)
        End If
    End Sub

    ''' <summary>
    ''' The hit point comes from the mouse arguments, or from the current cursor position when the
    ''' event carries none. Double-clicking the image cell opens a zoomed preview. Double-clicking
    ''' any other cell selects the focused item, but only if its ID is nonzero and the stock lookup
    ''' is current.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            Dim MouseArgs As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
            Dim view As GridView = TryCast(sender, GridView)
            If view Is Nothing Then Exit Sub

            Dim hInfo As GridHitInfo =
                view.CalcHitInfo(If(MouseArgs IsNot Nothing, MouseArgs.Location,
                view.GridControl.PointToClient(Control.MousePosition)))
            If hInfo.InRow OrElse hInfo.InRowCell Then
                If hInfo.Column IsNot Nothing AndAlso hInfo.Column.FieldName = colItemImage.FieldName Then

                    Dim imageBytes As Byte() = TryCast(view.GetRowCellValue(hInfo.RowHandle, hInfo.Column), Byte())
                    If imageBytes IsNot Nothing Then

                        ' GDI+ needs the source stream to stay open while the image is in use, so
                        ' the stream and image are disposed only after the modal preview closes.
                        Using imgStream As New System.IO.MemoryStream(imageBytes)
                        Using img As Image = Image.FromStream(imgStream)

                        Using formImg As New Form
                        With formImg
                            .Text = "عرض الصورة بحجم أكبر"
                            .Size = New Size(600, 600)
                        End With
                        Dim imgResized As New DevExpress.XtraEditors.PictureEdit
                        With imgResized
                            .Dock = DockStyle.Fill
                            .Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
                            .Image = img
                        End With

                        formImg.Controls.Add(imgResized)
                        formImg.ShowDialog()
                        End Using
                        End Using
                        End Using
                    End If
                Else
                    If OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID), Nothing) = 0 Then
                        Exit Sub
                    End If

                    Dim selectedID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID), Nothing)
                    If selectedID = 0 Then Exit Sub
                    If Not StockLookupIsCurrent() Then Exit Sub

                    Me.ItemID = selectedID
                    Me.Close()
                End If
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchItem.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' When e is Nothing, as on a direct call, the handler behaves as if Enter were pressed. A row
    ''' is chosen only when the grid has rows, the focused ID is nonzero, and the stock lookup is
    ''' current.
    ''' </summary>
    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        Try
            If IsNothing(e) = False Then
                If e.KeyCode <> Keys.Enter Then Exit Sub
            End If

            If GridView1.RowCount = 0 Then Exit Sub

            Dim selectedID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID), Nothing)
            If selectedID = 0 Then Exit Sub
            If Not StockLookupIsCurrent() Then Exit Sub

            Me.ItemID = selectedID
            Me.Close()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchItem.GridView1_KeyDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Characters typed while a grid has focus are passed to SilaSearchTyping.Redirect with
    ''' ItemName as the target.
    ''' </summary>
    Private Sub GridView1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles GridView1.KeyPress
        SilaSearchTyping.Redirect(GridView1, ItemName, e)
    End Sub

    Private Sub ResultGrids_KeyPress(sender As Object, e As KeyPressEventArgs) Handles GridView2.KeyPress, GridView3.KeyPress
        SilaSearchTyping.Redirect(TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView), ItemName, e)
    End Sub

    ''' <summary>
    ''' Enter, Up and Down open the store picker. Back and Delete reset the balance store, and the
    ''' key is marked handled so the editor does not also edit its text.
    ''' </summary>
    Private Sub StoreName_KeyDown(sender As Object, e As KeyEventArgs) Handles StoreName.KeyDown
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            StoreName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            e.Handled = True
            ResetBalanceStore()
        End If
    End Sub

    ''' <summary>
    ''' A click consumed by the delete-button support is ignored. The picker opens on click only
    ''' when the editor is not in standard text-entry mode.
    ''' </summary>
    Private Sub StoreName_Click(sender As Object, e As EventArgs) Handles StoreName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If StoreName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            StoreName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Escape works in two steps. The first press clears any rememberable search state and
    ''' refreshes; only when nothing is left to clear does it close with ItemID set to Nothing. Up
    ''' and Down move focus into the grid, and F2 adds an item.
    ''' </summary>
    Private Sub FrmSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GridControl1.Select()

        ElseIf e.KeyCode = Keys.Escape Then
            If ClearRememberableSearchState() Then
                e.Handled = True
                RefreshAfterEscClear()
            Else
                ItemID = Nothing
                Me.Close()
            End If
        ElseIf e.KeyCode = Keys.F2 Then
            BtnAddItem_Click(Nothing, Nothing)

        End If
    End Sub

    Private Function ReloadCurrentItemFiltersAsync() As Task
        ' Smart search counts as off when ProgDr is missing or ChSmartItemSearch is not 1, and in
        ' that case the "legacy" mode is passed to the fill request.
        Dim smartSearchOff = ProgDr Is Nothing OrElse OBJ.ToDec(ProgDr("ChSmartItemSearch"), Nothing) <> 1

        Dim q = BuildBatchedSearchQuery(ItemName.Text, smartSearchOff)
        Return RunFillGridRequestAsync(q.WherePart, If(smartSearchOff, "legacy", ""), Nothing, Nothing, q.BarcodeJoins)
    End Function

    ''' <summary>
    ''' Button presses are ignored until the filter controller exists.
    ''' </summary>
    Private Sub ItemFilterGroup_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemFilterGroup.ButtonClick
        If _itemFilterController IsNot Nothing Then
            _itemFilterController.HandleGroupButtonClick(e)
        End If
    End Sub

    Private Sub ItemFilterClassification_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemFilterClassification.ButtonClick
        If _itemFilterController IsNot Nothing Then
            _itemFilterController.HandleClassificationButtonClick(e)
        End If
    End Sub

    ''' <summary>
    ''' The row context menu is suppressed for restricted medical prices and shown only over a row.
    ''' </summary>
    Private Sub gridView1_PopupMenuShowing(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles GridView1.PopupMenuShowing
        If MedicalPricesRestricted Then Exit Sub
        If e.HitInfo.InRow Then
            PopupMenu1.ShowPopup(Control.MousePosition)
        End If
    End Sub

#Region "ItemSerial"

    ''' <summary>
    ''' The permission check applies only when UserDr is present, and a value of 0 blocks access.
    ''' The detail form runs modally for the focused item and is disposed after it closes.
    ''' </summary>
    Private Sub BarMakhzonHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarMakhzonHaraka.ItemClick
        If MedicalPricesRestricted Then Exit Sub
        Try
            If IsNothing(UserDr) = False Then
                If UserDr("BarMakhzonHaraka") = 0 Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If
            Dim selectedID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID), Nothing)
            Dim selectedName As String = GridView1.GetFocusedRowCellDisplayText(colItemName)
            If selectedID = 0 Then
                Exit Sub
            End If
            Dim Form1 As New FrmMakhzonHaraka
            Form1.SelectedItemID = selectedID
            Form1.SelectedItemName = selectedName
            Form1.MinimizeBox = False
            Form1.ShowDialog()
            Form1.Dispose()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchItem.BarMakhzonHaraka_ItemClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same gate and modal pattern as the previous handler, using the BarItemHaraka
    ''' permission and the item's name.
    ''' </summary>
    Private Sub BarItemHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarItemHaraka.ItemClick
        If MedicalPricesRestricted Then Exit Sub
        Try
            If IsNothing(UserDr) = False Then
                If UserDr("BarItemHaraka") = 0 Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If
            Dim selectedID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID), Nothing)
            Dim selectedName As String = GridView1.GetFocusedRowCellDisplayText(colItemName)
            If selectedID = 0 Then
                Exit Sub
            End If
            Dim Form1 As New FrmItemHaraka
            Form1.SelectedItemID = selectedID
            Form1.SelectedItemName = selectedName
            Form1.MinimizeBox = False
            Form1.ShowDialog()
            Form1.Dispose()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchItem.BarItemHaraka_ItemClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Follows the same gate and modal pattern, using the BarItem permission, and passes only the
    ''' item ID to the item form.
    ''' </summary>
    Private Sub BarItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarItem.ItemClick
        If MedicalPricesRestricted Then Exit Sub
        Try
            If IsNothing(UserDr) = False Then
                If UserDr("BarItem") = 0 Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If
            Dim selectedID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID), Nothing)
            If selectedID = 0 Then
                Exit Sub
            End If
            Dim Form1 As New FrmItem
            Form1.SelectedItemID = selectedID
            Form1.MinimizeBox = False
            Form1.ShowDialog()
            Form1.Dispose()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchItem.BarItem_ItemClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

End Class
