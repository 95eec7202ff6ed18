' Runs in-place cell editing on the invoice lines grid. ShowingEditor decides whether a cell may
' open and records its row, column, old value and display text in shared fields; ShownEditor hooks
' the editor's Leave, KeyDown and DoubleClick; ValidatingEditor checks dates and turns numeric
' text into a value. Closing, leaving or pressing Enter all lead to FastGrid_CommitCurrentEditor,
' which puts the old value back, passes the new one to GridView1_DoubleClick, reads the outcome
' from ERR and _fastGridSaveWrote, then reloads that one row. FastGridEditWorking blocks reentry
' while this code writes to the grid itself, and FastGridEditPending marks a recorded edit not yet
' committed or discarded.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors.Controls
Imports System.Net.Http


Partial Public Class FrmFatora
        Inherits DevExpress.XtraEditors.XtraForm

        ''' <summary>
        ''' Ends fast-edit mode and undoes what enabling it changed, using the values kept in the
        ''' FastGridOld* dictionaries and fields; a column with no saved entry keeps its current
        ''' options.
        ''' </summary>
        Private Sub FastGrid_StopEdit()
            If Not FastGridEditEnabled Then Exit Sub
            Try
                ' Errors from closing the editor are swallowed so the restore below always runs.
                GridView1.CloseEditor()
            Catch
            End Try
            ' All three flags are cleared so a later HiddenEditor or Leave event finds nothing
            ' pending and does no commit.
            FastGridEditEnabled = False
            FastGridEditPending = False
            FastGridEditWorking = False
            For Each c As GridColumn In GridView1.Columns
                If FastGridOldAllowEdit.ContainsKey(c.Name) Then c.OptionsColumn.AllowEdit = FastGridOldAllowEdit(c.Name)
                If FastGridOldAllowFocus.ContainsKey(c.Name) Then c.OptionsColumn.AllowFocus = FastGridOldAllowFocus(c.Name)
                If FastGridOldReadOnlyCol.ContainsKey(c.Name) Then c.OptionsColumn.ReadOnly = FastGridOldReadOnlyCol(c.Name)
                If FastGridOldColumnEdit.ContainsKey(c.Name) Then c.ColumnEdit = FastGridOldColumnEdit(c.Name)
            Next
            GridView1.OptionsBehavior.Editable = FastGridOldEditable
            GridView1.OptionsBehavior.ReadOnly = FastGridOldReadOnly
            GridView1.OptionsBehavior.EditorShowMode = FastGridOldEditorShowMode
            Try
                BarGridEdit.Caption = "التعديل السريع"
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Whitelist of columns that may open an editor; any column not named here returns False.
        ''' colCurrSar and colSum are closed for form type 10, colSlahiaDate is open only for form
        ''' types 2 and 6, and the four dimension columns and colMaxUnitKmia follow their sheet
        ''' settings.
        ''' </summary>
        Private Function FastGrid_CanEditColumn(c As GridColumn) As Boolean
            If c Is Nothing Then Return False
            If c.Name = colCurrSar.Name Then Return FormType_Number <> 10
            If c.Name = colSum.Name Then Return FormType_Number <> 10
            If c.Name = colFatoraKmia.Name Then Return True
            If c.Name = colAltol.Name OrElse c.Name = colAlard.Name OrElse c.Name = colAlertefa.Name OrElse c.Name = colAladad.Name Then Return Sheet_ShowCysarex = 1
            If c.Name = colMaxUnitKmia.Name Then Return OBJ.ToDec(Sheet_ShowMaxUnityKmia) = 1
            If c.Name = colSlahiaDate.Name Then Return FormType_Number = 2 OrElse FormType_Number = 6
            If c.Name = colItemName.Name Then Return Sheet_Fatora_Resturant <> 1
            If c.Name = colItemSarPay.Name Then Return True
            If c.Name = colItemSarPayJ.Name Then Return True
            If c.Name = colItemSarPayJJ.Name Then Return True
            If c.Name = colMontajItemNisba.Name Then Return True
            If c.Name = colItemBayan.Name Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Same answer as FastGrid_CanEditColumn except that colSlahiaDate never counts, even on
        ''' form types 2 and 6.
        ''' </summary>
        Private Function FastGrid_UseTextEditor(c As GridColumn) As Boolean
            If c Is Nothing Then Return False
            If c.Name = colSlahiaDate.Name Then Return False
            Return FastGrid_CanEditColumn(c)
        End Function

        ''' <summary>
        ''' Columns whose typed text ValidatingEditor evaluates as a number; colItemName,
        ''' colItemBayan and colSlahiaDate are editable but kept as text.
        ''' </summary>
        Private Function FastGrid_IsNumericColumn(c As GridColumn) As Boolean
            If c Is Nothing Then Return False
            If c.Name = colCurrSar.Name Then Return True
            If c.Name = colSum.Name Then Return True
            If c.Name = colFatoraKmia.Name Then Return True
            If c.Name = colAltol.Name OrElse c.Name = colAlard.Name OrElse c.Name = colAlertefa.Name OrElse c.Name = colAladad.Name Then Return True
            If c.Name = colMaxUnitKmia.Name Then Return True
            If c.Name = colItemSarPay.Name Then Return True
            If c.Name = colItemSarPayJ.Name Then Return True
            If c.Name = colItemSarPayJJ.Name Then Return True
            If c.Name = colMontajItemNisba.Name Then Return True
            Return False
        End Function

        ''' <summary>
        ''' The checks run in order and the first match cancels the editor, so their order decides
        ''' which side effect happens, such as the lock notice or a row reload.
        ''' </summary>
        Private Sub GridView1_FastEdit_ShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles GridView1.ShowingEditor
            ' This check comes before the enabled test, so a pending line reorder blocks editing
            ' even when fast edit is off.
            If _invoiceOrderDirty Then
                e.Cancel = True
                InvoiceLineOrderReadyForMutation()
                Exit Sub
            End If
            If FastGridEditEnabled = False Then Exit Sub
            ' This single handle is refused early, before the lock notice and marble checks; every
            ' other negative handle is caught further down.
            If GridView1.FocusedRowHandle = -2147483647 Then
                e.Cancel = True
                Exit Sub
            End If
            If FastGrid_DocumentLocked() Then
                e.Cancel = True
                NotifyLockedEditAttempt()
                Exit Sub
            End If
            Dim marbleEditLine = CLng(OBJ.ToDec(GridView1.GetFocusedRowCellValue("IDNumber")))
            Dim marbleEditFld = If(GridView1.FocusedColumn Is Nothing, String.Empty, GridView1.FocusedColumn.FieldName)
            ' A marble line opens only its raw sale price field or a cell that
            ' MarbleGridCellEditsInPlace allows.
            If IsMarbleLine(marbleEditLine) AndAlso Not IsMarbleRawSalePriceField(marbleEditLine, marbleEditFld) AndAlso Not MarbleGridCellEditsInPlace(marbleEditLine, marbleEditFld) Then
                e.Cancel = True
                Exit Sub
            End If
            ' Refuses a new editor while this code is itself writing cell values.
            If FastGridEditWorking Then
                e.Cancel = True
                Exit Sub
            End If
            If GridView1.FocusedRowHandle < 0 Then
                e.Cancel = True
                Exit Sub
            End If
            Dim c As GridColumn = GridView1.FocusedColumn
            If c Is Nothing Then
                e.Cancel = True
                Exit Sub
            End If
            If FastGrid_CanEditColumn(c) = False Then
                e.Cancel = True
                Exit Sub
            End If
            If c.Name = colItemSarPay.Name OrElse c.Name = colItemSarPayJ.Name OrElse c.Name = colItemSarPayJJ.Name Then
                ' With no UserDr loaded the price columns stay open; only a user row with
                ' ChangeSarPay = 0 closes them.
                If Not IsNothing(UserDr) Then
                    If UserDr.Item("ChangeSarPay") = 0 Then
                        e.Cancel = True
                        Exit Sub
                    End If
                End If
            End If
            If c.Name = colItemName.Name Then
                If Sheet_Fatora_Resturant = 1 Then
                    e.Cancel = True
                    Exit Sub
                ElseIf GridView1.GetFocusedRowCellDisplayText(colItemAledafat).ToString.Trim <> "" Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If
            FastGridEditIDNumber = GridView1.GetFocusedRowCellDisplayText(colIDNumber)
            If FastGridEditIDNumber.Trim = "" Then
                e.Cancel = True
                Exit Sub
            End If
            ' After a dimension or colMaxUnitKmia change, the commit stamps the line's ID here;
            ' difference columns of that line stay closed until it has been read again.
            If _fastGridRowReadPending.Count > 0 AndAlso FastGrid_IsDifferenceColumn(c.Name) Then
                Dim pendingIDNumber As Decimal = OBJ.ToDec(FastGridEditIDNumber)
                Dim pendingStartedAt As Integer
                If _fastGridRowReadPending.TryGetValue(pendingIDNumber, pendingStartedAt) Then
                    e.Cancel = True
                    ' Inside the memo window the edit is refused quietly. Example: stamped at tick
                    ' 1000 with a 500 ms window, a try at tick 1300 (300 ≤ 500) just cancels,
                    ' while a try at tick 1600 restamps and reloads the row.
                    If Environment.TickCount - pendingStartedAt <= ManufacturingSettingMemoMilliseconds Then Return
                    _fastGridRowReadPending(pendingIDNumber) = Environment.TickCount
                    FillGrid("", CInt(pendingIDNumber), False, FatoraGridRefreshMode.SingleRow)
                    Exit Sub
                End If
            End If
            ' Snapshot used by the commit to compare values and to restore the old one; the
            ' user-edited flag starts False so that merely opening and closing a cell saves
            ' nothing.
            FastGridEditRowHandle = GridView1.FocusedRowHandle
            FastGridEditColumn = c
            FastGridEditOldValue = GridView1.GetFocusedRowCellValue(c)
            FastGridEditOldDisplayText = GridView1.GetFocusedRowCellDisplayText(c)
            _fastGridUserEdited = False
            FastGridEditPending = True
        End Sub

        ''' <summary>
        ''' Skipped while the code itself is changing values, so only editors the user opened get
        ''' the handlers.
        ''' </summary>
        Private Sub GridView1_FastEdit_ShownEditor(sender As Object, e As EventArgs) Handles GridView1.ShownEditor
            If Not FastGridEditEnabled Then Exit Sub
            If FastGridEditWorking Then Exit Sub
            Dim ed As DevExpress.XtraEditors.BaseEdit = GridView1.ActiveEditor
            If ed IsNot Nothing Then
                ' Removing before adding keeps each handler attached once, even when the grid
                ' shows the same editor instance again.
                RemoveHandler ed.Leave, AddressOf FastGridEditor_Leave
                AddHandler ed.Leave, AddressOf FastGridEditor_Leave
                RemoveHandler ed.KeyDown, AddressOf FastGridEditor_KeyDown
                AddHandler ed.KeyDown, AddressOf FastGridEditor_KeyDown
                RemoveHandler ed.DoubleClick, AddressOf FastGridEditor_DoubleClick
                AddHandler ed.DoubleClick, AddressOf FastGridEditor_DoubleClick
                Try
                    Dim te As DevExpress.XtraEditors.TextEdit = TryCast(ed, DevExpress.XtraEditors.TextEdit)
                    ' Selecting all the text lets typing replace the old value instead of adding
                    ' to it.
                    If te IsNot Nothing Then te.SelectAll()
                Catch
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Hiding the editor by any route, such as a click elsewhere or moving rows, commits the
        ''' recorded edit.
        ''' </summary>
        Private Sub GridView1_FastEdit_HiddenEditor(sender As Object, e As EventArgs) Handles GridView1.HiddenEditor
            FastGrid_CommitCurrentEditor()
        End Sub

        Private Sub GridView1_FastEdit_ValidatingEditor(sender As Object, e As BaseContainerValidateEditorEventArgs) Handles GridView1.ValidatingEditor
            If Not FastGridEditEnabled Then Exit Sub
            If FastGridEditWorking Then Exit Sub
            ' Any validation pass counts as a user edit, which the commit needs before it will
            ' save.
            _fastGridUserEdited = True
            Dim c As GridColumn = GridView1.FocusedColumn
            If c Is Nothing Then Exit Sub
            If c.Name = colSlahiaDate.Name Then
                Dim ds As String = FastGrid_Text(e.Value).Trim
                ' A blank date passes, so the date can be cleared.
                If ds <> "" Then
                    If IsDate(ds) = False Then
                        e.Valid = False
                        e.ErrorText = "تاريخ الصلاحية غير صحيح"
                        Exit Sub
                    End If
                End If
            End If
            If FastGrid_IsNumericColumn(c) Then
                Dim s As String = FastGrid_Text(e.Value)
                ' For colMontajItemNisba a typed "10%" is read as "10" and stored as 10.
                If c.Name = colMontajItemNisba.Name Then s = s.Replace("%", "")
                If s.Trim <> "" Then
                    Dim v As Double = CalcQema(s)
                    ' Text that is neither a number nor a calculation is refused; a calculation that
                    ' comes to 0, such as 5-5, is kept.
                    If v = 0 AndAlso Not IsNumeric(s) AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(s, "^[\d.,\s+\-*/\\()]+$") Then
                        e.Valid = False
                        e.ErrorText = "القيمة غير صحيحة"
                        Exit Sub
                    End If
                    ' The cell takes the evaluated result, not the typed text, so "2*3" is stored
                    ' as whatever CalcQema returns for it, converted to Decimal.
                    e.Value = OBJ.ToDec(v)
                End If
            End If
        End Sub

        Private Sub FastGridEditor_Leave(sender As Object, e As EventArgs)
            FastGrid_CommitCurrentEditor()
        End Sub

        Private Sub FastGridEditor_KeyDown(sender As Object, e As KeyEventArgs)
            ' Enter closes the editor, which raises HiddenEditor and commits; focus then goes back
            ' to the grid.
            If e.KeyCode = Keys.Enter Then
                e.Handled = True
                e.SuppressKeyPress = True
                Try
                    GridView1.CloseEditor()
                Catch
                End Try
                GridView1.Focus()
            ElseIf e.KeyCode = Keys.Escape Then
                e.Handled = True
                e.SuppressKeyPress = True
                ' Pending is cleared and Working set first, so the HiddenEditor commit does
                ' nothing and writing the old value back is not taken as an edit.
                FastGridEditPending = False
                FastGridEditWorking = True
                Try
                    If FastGridEditRowHandle >= 0 AndAlso FastGridEditColumn IsNot Nothing Then
                        GridView1.SetRowCellValue(FastGridEditRowHandle, FastGridEditColumn, FastGridEditOldValue)
                        GridView1.PostEditor()
                        GridView1.UpdateCurrentRow()
                    End If
                    GridView1.CloseEditor()
                Catch
                Finally
                    FastGridEditWorking = False
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Commits the edit recorded by ShowingEditor. The cell is first reset to its old value,
        ''' then the new value goes to GridView1_DoubleClick, and the cell shows the new value only
        ''' if that call wrote it and set no ERR.
        ''' </summary>
        Private Sub FastGrid_CommitCurrentEditor()
            If Not FastGridEditEnabled Then Exit Sub
            If FastGridEditWorking Then Exit Sub
            If Not FastGridEditPending Then Exit Sub
            If FastGridEditColumn Is Nothing Then
                FastGridEditPending = False
                Exit Sub
            End If
            ' The snapshot is copied into locals before any grid call, so the rest of the method
            ' works on the edit as it was recorded.
            Dim resetPending As Boolean = True
            Dim rowHandle As Integer = FastGridEditRowHandle
            Dim column As GridColumn = FastGridEditColumn
            Dim oldValue As Object = FastGridEditOldValue
            Dim oldDisplay As String = FastGridEditOldDisplayText
            Dim idNumber As String = FastGridEditIDNumber
            Dim currentValue As Object = Nothing
            Dim currentDisplay As String = ""
            Try
                ' Set inside Try so that Finally always clears it, whichever Exit Sub is taken.
                FastGridEditWorking = True
                If rowHandle < 0 Then Exit Sub
                If column Is Nothing Then Exit Sub
                If idNumber.Trim = "" Then Exit Sub
                If GridView1.ActiveEditor IsNot Nothing Then
                    If GridView1.ActiveEditor.IsModified Then _fastGridUserEdited = True
                    ' If the value fails validation, the edit stays pending so it can be committed
                    ' once corrected.
                    If GridView1.PostEditor() = False Then
                        resetPending = False
                        Exit Sub
                    End If
                End If
                If GridView1.UpdateCurrentRow() = False Then
                    resetPending = False
                    Exit Sub
                End If
                currentValue = GridView1.GetRowCellValue(rowHandle, column)
                currentDisplay = GridView1.GetRowCellDisplayText(rowHandle, column)
                Dim sameValue As Boolean = FastGrid_SameValue(column, oldValue, currentValue, oldDisplay, currentDisplay)
                Try
                    GridView1.CloseEditor()
                Catch
                End Try
                ' An editor that was opened and left without any change ends here, with no save
                ' and no reload.
                If Not _fastGridUserEdited Then
                    Exit Sub
                End If
                ' With _gridMoveFastPath on, an unchanged value is left in place without being
                ' written back.
                If sameValue AndAlso _gridMoveFastPath AndAlso Object.Equals(oldValue, currentValue) Then
                    Exit Sub
                End If
                Try
                    ' The old value is put back before saving, so the cell never shows a value
                    ' that the save step has not accepted.
                    GridView1.SetRowCellValue(rowHandle, column, oldValue)
                    GridView1.PostEditor()
                    GridView1.UpdateCurrentRow()
                Catch
                End Try
                If sameValue Then
                    Exit Sub
                End If
                GridView1.FocusedRowHandle = rowHandle
                GridView1.FocusedColumn = column
                ERR = ""
                _fastGridSaveWrote = False
                Dim needsResult As Boolean = False
                ' Passing True and currentValue makes the double-click routine apply this value;
                ' it reports failure through ERR and a completed write through _fastGridSaveWrote.
                GridView1_DoubleClick(GridView1, Nothing, column.Name, True, currentValue)
                If Not IsNothing(ERR) AndAlso ERR.Trim <> "" Then
                    Try
                        GridView1.SetRowCellValue(rowHandle, column, oldValue)
                        GridView1.PostEditor()
                        GridView1.UpdateCurrentRow()
                    Catch
                    End Try
                ElseIf _fastGridSaveWrote Then
                    Try
                        ' The new value is written only if the row at this handle still carries
                        ' the same IDNumber, because the save can reorder or reload rows.
                        If GridView1.GetRowCellDisplayText(rowHandle, colIDNumber).Trim = idNumber.Trim Then
                            GridView1.SetRowCellValue(rowHandle, column, currentValue)
                        End If
                    Catch
                    End Try
                    If column.Name = colCurrSar.Name Then needsResult = True
                End If
                If idNumber.Trim <> "" Then
                    If IsNothing(ERR) OrElse ERR.Trim = "" Then
                        ' Only a successful change to colMaxUnitKmia or a dimension column stamps
                        ' the line, holding its difference columns closed in ShowingEditor until
                        ' it is read again.
                        If column.Name = colMaxUnitKmia.Name OrElse column.Name = colAltol.Name OrElse column.Name = colAlard.Name OrElse column.Name = colAlertefa.Name OrElse column.Name = colAladad.Name Then
                            _fastGridRowReadPending(OBJ.ToDec(idNumber)) = Environment.TickCount
                        End If
                    End If
                    ' The row is reloaded whether the save failed or not, so the grid matches
                    ' stored data; only a written price change then offers to apply the price to
                    ' the same item's other lines.
                    FillGrid("", OBJ.ToDec(idNumber), False, FatoraGridRefreshMode.SingleRow)
                    If needsResult Then OfferApplyPriceToSameItemLines(OBJ.ToDec(idNumber), OBJ.ToDec(currentValue), False)
                End If
            Catch ex As Exception
                ' On any exception the old value is restored and the row reloaded, each in its own
                ' swallowed Try, before the error dialog is shown.
                Try
                    If rowHandle >= 0 AndAlso column IsNot Nothing Then
                        GridView1.SetRowCellValue(rowHandle, column, oldValue)
                        GridView1.PostEditor()
                        GridView1.UpdateCurrentRow()
                    End If
                Catch
                End Try
                Try
                    If idNumber.Trim <> "" Then FillGrid("", OBJ.ToDec(idNumber), False, FatoraGridRefreshMode.SingleRow)
                Catch
                End Try
                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", ex, "FrmFatora.FastGrid_CommitCurrentEditor", Me, "", "")
            Finally
                ' Stays pending only when PostEditor or UpdateCurrentRow refused, so the user can
                ' still fix the value.
                If resetPending Then
                    FastGridEditPending = False
                    _fastGridUserEdited = False
                End If
                FastGridEditWorking = False
            End Try
        End Sub

        ''' <summary>
        ''' A document counts as locked when DonDocumentLable is visible or when it has an ID and
        ''' DocumentWait is not 1; for example FatoraID 57 with DocumentWait 0 is locked, while
        ''' FatoraID 0 never is by that rule.
        ''' </summary>
        Private Function FastGrid_DocumentLocked() As Boolean
            If DonDocumentLable.Visible OrElse (OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1) Then Return True
            ' Form type 14 adds two more locks for saved documents: one marked deleted, and one
            ' the current user has no Edit permission on.
            If FormType_Number = 14 AndAlso OBJ.ToDec(FatoraID.Text) <> 0 Then
                If OBJ.ToDec(Del.Text) = 1 Then Return True
                If Not SilaPermissionEvaluator.CanExecuteDocument(14, "Edit", True) Then Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Hides the open editor without saving: pending is cleared and Working set, so the
        ''' HiddenEditor commit returns at once.
        ''' </summary>
        Private Sub FastGrid_DiscardOpenEditor()
            If Not FastGridEditEnabled OrElse FastGridEditWorking OrElse GridView1.ActiveEditor Is Nothing Then Exit Sub
            FastGridEditPending = False
            FastGridEditWorking = True
            Try
                GridView1.HideEditor()
            Catch
            Finally
                FastGridEditWorking = False
            End Try
        End Sub

        Private Sub FastGridEditor_DoubleClick(sender As Object, e As EventArgs)
            If Not FastGridEditEnabled Then Exit Sub
            If FastGridEditWorking Then Exit Sub
            If FastGridEditColumn Is Nothing Then Exit Sub
            ' The column name is read before the editor is hidden, because the deferred call below
            ' runs later.
            Dim editedColName As String = FastGridEditColumn.Name
            FastGrid_DiscardOpenEditor()
            ' Setting the lowest bit means the stored tick is never 0.
            _fastGridEditorDoubleClickTick = Environment.TickCount Or 1
            Try
                ' BeginInvoke runs the grid's double-click handling after this event returns, once
                ' the editor is gone.
                BeginInvoke(Sub()
                                GridView1_DoubleClick(GridView1, Nothing, editedColName)
                            End Sub)
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Builds an N'...' SQL Unicode literal by doubling each single quote, so it's becomes
        ''' N'it''s'; Nothing gives N''.
        ''' </summary>
        Private Shared Function InvoiceCellSqlText(value As String) As String
            If value Is Nothing Then value = ""
            Return "N'" & value.Replace("'", "''") & "'"
        End Function

End Class
