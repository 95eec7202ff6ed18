' Provides the slab editor's grid refresh and the handlers for its add, save, delete and
' delete-pack buttons. Each handler first checks _busy and _loaded and reads form values into
' locals. It then runs a SilaSlabBarcodeService call on a background thread and checks IsDisposed
' before touching the form again. After a successful add or save, RefreshAsync(True) reloads the
' item's slabs, rebinds the grid and refocuses the barcode that was focused before. Add and save
' wrap their work in SetBusy(True) and SetBusy(False); deletes go through RunDeleteAsync or
' DeletePackAsync.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Partial Public Class FrmSlabEditor
    Inherits XtraForm

    Private Async Function RefreshAsync(ByVal keepPack As Boolean) As Task
        ' The item id, sold filter and barcode to restore are read on the UI thread before the
        ' await, so the background load uses the values from the moment of the call. A focused
        ' grid row takes priority over the editor's current barcode, and 0 from both means nothing
        ' is refocused.
        Dim requestedItemId As Long = _itemId
        Dim showSold As Boolean = ShowSoldEditor.Checked
        Dim focusedBarcode As Long = FocusedBarcodeId()
        If focusedBarcode = 0 Then focusedBarcode = CurrentBarcodeId()
        Dim rows = Await Task.Run(Function() SilaSlabBarcodeService.LoadItemSlabs(requestedItemId, showSold))
        ' If the form closed while the load was running, the new table is disposed here because it
        ' will never be bound.
        If IsDisposed Then
            rows.Dispose()
            Return
        End If

        ' The previous table is disposed only after the grid has been switched to the new rows and
        ' its groups expanded, so the grid is not left bound to a disposed source.
        Dim oldRows As DataTable = _slabs
        ' Suppress view repaints while we swap the data source (avoid intermediate flicker).
        SlabView.BeginUpdate()
        Try
            Grid.DataSource = rows
            _slabs = rows
            ' Keep the pack grouping applied when the grid rebuilds its columns.
            colAlhozma.GroupIndex = 0
        Finally
            SlabView.EndUpdate()
        End Try

        SlabView.ExpandAllGroups()
        If oldRows IsNot Nothing Then oldRows.Dispose()

        ' After the data source is swapped, move the view & selection back to the focused/current barcode.
        If focusedBarcode > 0 Then
            ' The code treats Integer.MinValue as "no row with this BarcodeID", for example when
            ' the slab is now hidden by the sold filter; in that case focus stays wherever the
            ' rebound grid put it.
            Dim restoreIdx = SlabView.LocateByValue("BarcodeID", focusedBarcode)
            If restoreIdx <> Integer.MinValue Then
                SlabView.FocusedRowHandle = restoreIdx
                SlabView.MakeRowVisible(restoreIdx)
            End If
        End If

        ' keepPack is passed through so that callers refreshing after an add or save can keep the
        ' pack; UpdatePackStatus runs after the rebind, so it sees the new _slabs.
        ResetEditors(keepPack)
        UpdatePackStatus()
    End Function

    Private Async Sub BtnAddDimensions_Click(sender As Object, e As EventArgs) Handles BtnAddDimensions.Click
        If _busy OrElse Not _loaded OrElse Not AllowMutation(False) Then Exit Sub
        ' Centimetre input is converted before the values are read, so the positive-value checks
        ' below work in metres. Checks run in order: length, width, count, unit; each failure
        ' stops at the first problem and focuses the editor concerned.
        ConvertCentimeterInput(LengthEditor)
        ConvertCentimeterInput(WidthEditor)
        Dim length As Decimal = ReadEditorDecimal(LengthEditor)
        Dim width As Decimal = ReadEditorDecimal(WidthEditor)
        If length <= 0D Then
            StatusLabel.Text = "اكتب طول اللوح بالمتر أولًا."
            LengthEditor.Select()
            Exit Sub
        End If
        If width <= 0D Then
            StatusLabel.Text = "اكتب عرض اللوح بالمتر أولًا."
            WidthEditor.Select()
            Exit Sub
        End If
        Dim count As Integer = Convert.ToInt32(CountEditor.Value)
        If count < 1 Then
            StatusLabel.Text = "العدد يجب أن يكون 1 أو أكثر."
            CountEditor.Select()
            Exit Sub
        End If
        Dim unitId As Long = ReadHiddenLong(UnitIDEditor)
        ' When the hidden unit editor holds 0 or less, the item's default unit is used; if that is
        ' also 0 or less, nothing is sent to the service.
        If unitId <= 0 Then unitId = _defaultUnitId
        If unitId <= 0 Then
            ShowWarning("لا توجد وحدة افتراضية لهذا الصنف. عرّف وحدة الصنف في بطاقته أولًا.")
            Exit Sub
        End If

        ' These values are copied into locals so the background lambda does not read form controls
        ' off the UI thread. The pack may be empty; the pack returned by the service is written
        ' back into the editor.
        Dim targetItemId As Long = _itemId
        Dim targetItemName As String = _itemName
        Dim pack As String = PackEditor.Text.Trim()
        Dim thickness As Decimal = ReadEditorDecimal(ThicknessEditor)
        SetBusy(True)
        Try
            Dim result = Await Task.Run(Function() SilaSlabBarcodeService.AddSlabs(targetItemId, unitId, pack, length, width, thickness, count, targetItemName))
            If IsDisposed Then Exit Sub
            ' A missing or empty InsertedIds list counts as a failure even when no exception was
            ' thrown; JoinMessages builds the warning from the service message, its error text and
            ' a fallback.
            If result.InsertedIds Is Nothing OrElse result.InsertedIds.Count = 0 Then
                ShowWarning(JoinMessages(result.Message, result.ErrorText, "لم تتم إضافة أي لوح."))
                Exit Sub
            End If

            PackEditor.Text = result.Pack
            ' The status text is built before the refresh. Because RefreshAsync resets the
            ' editors, the entered dimensions are written back afterwards so the same size can be
            ' added again.
            Dim statusText = "تمت إضافة " & result.InsertedIds.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " لوح إلى الحزمة " & result.Pack
            Await RefreshAsync(True)
            If IsDisposed Then Exit Sub
            LengthEditor.EditValue = length
            WidthEditor.EditValue = width
            ThicknessEditor.EditValue = thickness
            StatusLabel.Text = statusText
        Catch ex As Exception
            If IsDisposed Then Exit Sub
            FrmVelratoErrorDetails.ShowFailure("تعذر إضافة الألواح.", ex, "FrmSlabEditor.AddDimensions", Me, ex.Message, "")
        Finally
            ' This Finally block also runs on the early Exit Sub paths. It returns the caret to
            ' the length editor with its text selected for the next entry.
            If Not IsDisposed Then
                SetBusy(False)
                LengthEditor.Select()
                LengthEditor.SelectAll()
            End If
        End Try
    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        If _busy OrElse Not _loaded OrElse Not AllowMutation(False) Then Exit Sub
        ConvertCentimeterInput(LengthEditor)
        ConvertCentimeterInput(WidthEditor)
        ' A barcode text is always required; a pack is required only when there is no current
        ' BarcodeID, that is, for a new record.
        Dim barcodeId As Long = CurrentBarcodeId()
        Dim pack As String = PackEditor.Text.Trim()
        Dim barcodeText As String = BarcodeEditor.Text.Trim()
        If barcodeText.Length = 0 Then
            StatusLabel.Text = "اختر لوحًا بالنقر مرتين، أو اكتب باركودًا ثم «حفظ»."
            BarcodeEditor.Select()
            Exit Sub
        End If
        If barcodeId = 0 AndAlso pack.Length = 0 Then
            ShowWarning("اكتب رقم الحزمة أولًا، أو استعمل «إضافة الأبعاد» لتوليد حزمة جديدة.")
            PackEditor.Select()
            Exit Sub
        End If

        Dim unitId As Long = ReadHiddenLong(UnitIDEditor)
        If unitId <= 0 Then unitId = _defaultUnitId
        Dim record As New VelratoSlabBarcodeRecord() With {
            .BarcodeID = barcodeId, .ItemID = _itemId, .UnitID = unitId, .ItemBarcode = barcodeText, .Pack = pack,
            .LengthMeters = ReadEditorDecimal(LengthEditor), .WidthMeters = ReadEditorDecimal(WidthEditor),
            .ThicknessMeters = ReadEditorDecimal(ThicknessEditor) / 100D, .Sale = CInt(ReadHiddenLong(SaleEditor))}
        Dim recordItemName As String = _itemName
        SetBusy(True)
        Try
            Dim result = Await Task.Run(Function() SilaSlabBarcodeService.Save(record, recordItemName))
            If IsDisposed Then Exit Sub
            ' Inserted and Updated refresh the grid; Failed opens the error-details dialog with
            ' ErrorText wrapped in an InvalidOperationException; any other outcome only shows a
            ' warning.
            Select Case result.Outcome
                Case SilaSlabSaveOutcome.Inserted, SilaSlabSaveOutcome.Updated
                    Dim statusText = If(result.Outcome = SilaSlabSaveOutcome.Inserted, "تم حفظ الباركود ", "تم تعديل اللوح ") & barcodeText
                    Await RefreshAsync(True)
                    If IsDisposed Then Exit Sub
                    StatusLabel.Text = statusText
                Case SilaSlabSaveOutcome.Failed
                    StatusLabel.Text = JoinMessages(result.Message, String.Empty, "تعذر حفظ الباركود.")
                    FrmVelratoErrorDetails.ShowFailure(StatusLabel.Text, New InvalidOperationException(JoinMessages(result.ErrorText, String.Empty, StatusLabel.Text)), "FrmSlabEditor.Save", Me, result.ErrorText, "")
                Case Else
                    ShowWarning(JoinMessages(result.Message, result.ErrorText, "تعذر حفظ الباركود."))
            End Select
        Catch ex As Exception
            If IsDisposed Then Exit Sub
            FrmVelratoErrorDetails.ShowFailure("تعذر حفظ الباركود.", ex, "FrmSlabEditor.Save", Me, ex.Message, "")
        Finally
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Sub

    Private Async Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If _busy OrElse Not _loaded Then Exit Sub
        ' The delete target is chosen in this order: the selected slab rows, then the focused slab
        ' row, then the pack of a focused group row (deleted as a whole pack), then the editor's
        ' current barcode.
        Dim selectedIds As List(Of Long) = SelectedSlabIds()
        ' Also honour the view's currently focused row (first click selects,
        ' so the user never has to Ctrl+click just to delete a barcode).
        If selectedIds.Count = 0 Then
            Dim focusedId As Long = FocusedBarcodeId()
            If focusedId > 0 Then selectedIds.Add(focusedId)
        End If
        If selectedIds.Count = 0 AndAlso FocusedGroupPack().Length > 0 Then Await DeletePackAsync(FocusedGroupPack()) : Exit Sub
        If selectedIds.Count = 0 AndAlso CurrentBarcodeId() > 0 Then selectedIds.Add(CurrentBarcodeId())
        If selectedIds.Count = 0 Then ShowInformation("حدد اللوح في القائمة بنقرة واحدة (أو أشّر على عدة ألواح) ثم اضغط «حذف اللوح».") : Exit Sub
        ' AllowMutation(True) is checked only once ids have been resolved; the pack branch above
        ' has already handed off to DeletePackAsync by this point.
        If Not AllowMutation(True) Then Exit Sub
        Dim text = "هل تريد حذف الألواح المحددة (" & selectedIds.Count.ToString(Globalization.CultureInfo.InvariantCulture) & ")؟"
        ' For a single slab, the confirmation names its barcode by scanning _slabs. Rows in the
        ' Deleted state are skipped because ADO.NET throws when their values are read.
        If selectedIds.Count = 1 AndAlso _slabs IsNot Nothing Then
            For Each sr As DataRow In _slabs.Rows
                If sr.RowState <> DataRowState.Deleted AndAlso ReadLong(sr, "BarcodeID") = selectedIds(0) Then text = "هل تريد حذف اللوح " & ReadText(sr, "ItemBarcode") & "؟" : Exit For
            Next
        End If
        ' The confirmation dialog is shown only when ConfirmDeletes is set; otherwise deletion
        ' proceeds straight away.
        If ConfirmDeletes AndAlso XtraMessageBox.Show(Me, text, DialogCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        Dim deleteItemId As Long = _itemId
        Dim deleteItemName As String = _itemName
        Await RunDeleteAsync(Function() SilaSlabBarcodeService.DeleteSlabs(deleteItemId, selectedIds, deleteItemName), String.Empty)
    End Sub

    Private Async Sub BtnDeletePack_Click(sender As Object, e As EventArgs) Handles BtnDeletePack.Click
        If _busy OrElse Not _loaded Then Exit Sub
        ' Honour the focused group row first; fall back to any focused slab row
        ' (covers the case where the grid is filtered down to a single pack).
        ' Finally, accept a value typed/left in the pack editor for UI flows
        ' where the grid focus is not on the right row.
        Dim pack As String = FocusedGroupPack()
        If pack.Length = 0 Then pack = FocusedRowPack()
        If pack.Length = 0 Then pack = PackEditor.Text.Trim()
        If pack.Length = 0 Then
            ShowInformation("حدد الحزمة في القائمة (سطر الحزمة أو أي لوح فيها) أو اكتب رقمها في خانة «الحزمة :» ثم اضغط «حذف الحزمة».")
            Exit Sub
        End If
        Await DeletePackAsync(pack)
    End Sub

End Class
