' Keeps a row of item-entry editors in step with the columns of GridView1, and moves focus through
' those editors from the keyboard. After a saved layout is loaded, the row-schema code runs in a
' fixed order: it re-hides denied columns, applies first-run defaults, shows hidden columns that
' have overlayable editors, and shows the columns that sheet settings ask for. Each column it
' shows is placed using a fixed column order. The watcher code builds a stop list with ItemBarcode
' first, followed by editable editors sorted by their column's VisibleIndex. Enter, Backspace in
' an empty editor and arrow keys at the edge of the text use this list to move focus, and an Enter
' past the last stop saves the item. The entry points that take a handle map a raw window handle
' to a control on this form. All of them bail out until _entryRowReady is set.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmFatora
    Inherits XtraForm

#Region "ROW SCHEMA"

    ''' <summary>
    ''' Searches every slot's editor-to-column map by reference and returns the column of the first
    ''' match, or Nothing when the control is not an entry editor.
    ''' </summary>
    Private Function EntryColumnOf(editor As Control) As GridColumn
        For Each s In _entrySlots
            For Each kv In s.Editors
                If System.Object.ReferenceEquals(kv.Key, editor) Then Return kv.Value
            Next
        Next
        Return Nothing
    End Function

    Private Sub EnsureEntryItemHasPlace()
        ' Forces colItemName visible only when the item editor is not in the bar, the form is
        ' visible, neither item column is showing and Sheet_Fatora_Resturant is not 1. In every
        ' other case the grid is left as it is.
        If _entryItemInBar OrElse Not Me.Visible OrElse EntryItemFirstColumn().Visible OrElse colItemName.Visible OrElse Sheet_Fatora_Resturant = 1 Then Return
        colItemName.Visible = True
    End Sub

    Private Sub EnsureEntrySaveColumn(wanted As Boolean)
        Dim col = colEntrySave
        If col Is Nothing Then Return
        ' A detached save column is added to GridView1 first, so the settings below apply to a
        ' column the view actually shows.
        If col.View Is Nothing Then GridView1.Columns.Add(col)

        Dim w As Integer = EntrySaveColumnTargetWidth()
        ' Each property is written only when it differs, so repeated calls leave properties that
        ' are already correct untouched.
        With col
            If .OptionsColumn.AllowMove Then .OptionsColumn.AllowMove = False
            If .OptionsColumn.AllowSize Then .OptionsColumn.AllowSize = False
            If .OptionsColumn.AllowShowHide Then .OptionsColumn.AllowShowHide = False
            If .OptionsColumn.ShowInCustomizationForm Then .OptionsColumn.ShowInCustomizationForm = False
            If .OptionsColumn.AllowEdit Then .OptionsColumn.AllowEdit = False
            If .OptionsColumn.AllowFocus Then .OptionsColumn.AllowFocus = False
            If Not .OptionsColumn.FixedWidth Then .OptionsColumn.FixedWidth = True
            If .OptionsColumn.Printable <> DevExpress.Utils.DefaultBoolean.False Then .OptionsColumn.Printable = DevExpress.Utils.DefaultBoolean.False
            If .OptionsFilter.AllowFilter Then .OptionsFilter.AllowFilter = False
            If .OptionsFilter.AllowAutoFilter Then .OptionsFilter.AllowAutoFilter = False
            If .Fixed <> FixedStyle.Right Then .Fixed = FixedStyle.Right
            ' MaxWidth is raised before MinWidth is set, so MinWidth is never set above the
            ' current MaxWidth. For example, with MaxWidth 20 and w 40, MaxWidth becomes 40 first.
            ' The later line lowers a larger MaxWidth back to w. The end result is Min = Max =
            ' Width = w, which fixes the width.
            If .MaxWidth < w Then .MaxWidth = w
            If .MinWidth <> w Then .MinWidth = w
            If .MaxWidth <> w Then .MaxWidth = w
            If .Width <> w Then .Width = w
            If Not .Visible Then .Visible = True
        End With
    End Sub


    ''' <summary>
    ''' A null PreviousVersion counts as an empty string. Any layout whose version differs from
    ''' EntryLayoutVersion, including one with no version, therefore queues the pass that re-shows
    ''' hidden editor columns.
    ''' </summary>
    Private Sub EntryRow_BeforeLoadLayout(sender As Object, e As DevExpress.Utils.LayoutAllowEventArgs) Handles GridView1.BeforeLoadLayout
        _entryAnyLayoutRestored = True
        _entrySettingColumnsPending = True
        If Not String.Equals(If(e.PreviousVersion, String.Empty), EntryLayoutVersion, System.StringComparison.Ordinal) Then
            _entryOldLayoutPending = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds _entryDenied from the six money and cost columns. A column is denied when it is
    ''' hidden and the user is not allowed to show it. colItemCost is skipped while
    ''' _expenseHiddenLegacyCost is set.
    ''' </summary>
    Friend Sub EntrySnapshotDeniedColumns()
        ' The previous set is copied before clearing, so columns that are no longer denied can
        ' have ShowInCustomizationForm turned back on.
        Dim prevShown As New List(Of GridColumn)(_entryDenied)
        _entryDenied.Clear()
        For Each c In {colItemCost, colCurrSar, colSum, colItemSarPay, colItemSarPayJ, colItemSarPayJJ}
            If System.Object.ReferenceEquals(c, colItemCost) AndAlso _expenseHiddenLegacyCost Then Continue For
            If Not c.Visible AndAlso Not c.OptionsColumn.AllowShowHide Then _entryDenied.Add(c)
        Next
        For Each c In prevShown
            If Not _entryDenied.Contains(c) AndAlso Not c.OptionsColumn.ShowInCustomizationForm Then c.OptionsColumn.ShowInCustomizationForm = True
        Next
    End Sub

    ''' <summary>
    ''' A restored layout may turn denied columns back on. This forces each one hidden again and
    ''' removes it from the customization form.
    ''' </summary>
    Private Sub EntryReassertDeniedColumns()
        If _entryDenied.Count = 0 Then Return
        For Each c In _entryDenied
            If c.Visible Then c.Visible = False
            If c.OptionsColumn.AllowShowHide Then c.OptionsColumn.AllowShowHide = False
            If c.OptionsColumn.ShowInCustomizationForm Then c.OptionsColumn.ShowInCustomizationForm = False
        Next
    End Sub

    Private Sub EntryApplyPendingColumnDefaults()
        ' When the row is not ready or the form is hidden, nothing runs and the pending flags stay
        ' set for a later call.
        If Not _entryRowReady OrElse Me.IsDisposed OrElse Me.Disposing OrElse Not Me.Visible Then Return
        Try
            If Not _entryDefaultsDone Then
                ' The flag is set before the work, so the defaults run at most once per form, even
                ' if they throw.
                _entryDefaultsDone = True
                ' Defaults apply only when no saved layout was loaded. The pay columns whose
                ' editors can be overlaid are shown, and colSlahiaDate is moved to the pay
                ' column's index when it sits to its right.
                If Not _entryAnyLayoutRestored Then
                    Dim defShow As New List(Of GridColumn)()
                    If EntryEditorOverlayable(ItemSar) AndAlso Not colItemSarPay.Visible AndAlso colItemSarPay.OptionsColumn.AllowShowHide Then defShow.Add(colItemSarPay)
                    If EntryEditorOverlayable(ItemSarJ) AndAlso Not colItemSarPayJ.Visible AndAlso colItemSarPayJ.OptionsColumn.AllowShowHide Then defShow.Add(colItemSarPayJ)
                    If defShow.Count > 0 Then EntryShowColumns(defShow)
                    If colSlahiaDate.Visible AndAlso colItemSarPay.Visible AndAlso colSlahiaDate.OptionsColumn.AllowShowHide AndAlso colSlahiaDate.VisibleIndex > colItemSarPay.VisibleIndex Then
                        colSlahiaDate.VisibleIndex = colItemSarPay.VisibleIndex
                    End If
                End If
            End If

            ' The old-layout flag is cleared only when ProtectHiddenEntryColumns reports success;
            ' it returns False while the form is hidden.
            If _entryOldLayoutPending AndAlso ProtectHiddenEntryColumns() Then
                _entryOldLayoutPending = False
            End If

            If _entrySettingColumnsPending Then
                _entrySettingColumnsPending = False
                EntryShowSettingColumns()
            End If
        Catch ex As System.Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.EntryApplyPendingColumnDefaults", "", Nothing)
        End Try
    End Sub

    Private Sub EntryRow_LayoutRestored(restoredView As Object)
        ' Only the main view's restore matters. Denied columns are re-hidden before the defaults
        ' run, and the cached header signature is cleared before ApplyEntryRowState is called.
        If restoredView IsNot GridView1 OrElse Me.IsDisposed OrElse Me.Disposing OrElse Not _entryRowReady Then Return
        EntryReassertDeniedColumns()
        EntryApplyPendingColumnDefaults()
        _entryHeaderSignature = Nothing
        ApplyEntryRowState()
    End Sub


    Private Function EntryColumnProtectable(editor As Control, column As GridColumn) As Boolean
        ' A hidden column is re-shown for its editor only if the user may show it and the editor
        ' can be overlaid. Excluded are colAlertefa, colItemSarPayJJ, ItemCost's column, and
        ' colUnitName when Sheet_ShowMaxUnityKmia is 1.
        If column Is Nothing OrElse column.Visible OrElse Not column.OptionsColumn.AllowShowHide Then Return False
        If System.Object.ReferenceEquals(column, colAlertefa) Then Return False
        If System.Object.ReferenceEquals(editor, ItemCost) Then Return False
        If System.Object.ReferenceEquals(column, colItemSarPayJJ) Then Return False
        If Not EntryEditorOverlayable(editor) Then Return False
        If System.Object.ReferenceEquals(column, colUnitName) AndAlso OBJ.ToDec(Sheet_ShowMaxUnityKmia, Nothing) = 1 Then Return False
        Return True
    End Function


    Private Function ProtectHiddenEntryColumns() As Boolean
        ' Returns False only while the form is hidden, which leaves the caller's pending flag set
        ' so it can retry.
        If Not Me.Visible Then Return False
        Dim protect As New List(Of GridColumn)()
        For Each s In _entrySlots
            For Each kv In s.Editors
                If EntryColumnProtectable(kv.Key, kv.Value) Then protect.Add(kv.Value)
            Next
        Next
        EntryShowColumns(protect)
        Return True
    End Function

    ''' <summary>
    ''' Each column is placed right after the nearest earlier visible column in the order array. For
    ''' example, with colCurrSar at VisibleIndex 5, colSum gets 6. If no earlier column is visible,
    ''' it takes the index of the nearest later visible column. colAltol, colAlard and colAladad
    ''' instead take colFatoraKmia's index minus one while colFatoraKmia is visible.
    ''' </summary>
    Private Sub EntryShowColumns(toShow As List(Of GridColumn))
        If toShow.Count = 0 Then Return
        Dim order = {EntryItemFirstColumn(), colItemName, colAltol, colAlard, colAlertefa, colAladad,
                     colUnitName, colFatoraKmia, colMaxUnitKmia, colCurrSar, colSum,
                     colItemCost, colSlahiaDate, colItemSarPay, colItemSarPayJ, colItemSarPayJJ}
        ' Batches the visibility changes. EndUpdate sits in Finally so the view is unlocked even
        ' if positioning throws.
        GridView1.BeginUpdate()
        Try
            For Each c In toShow
                c.Visible = True
                If (System.Object.ReferenceEquals(c, colAltol) OrElse System.Object.ReferenceEquals(c, colAlard) OrElse System.Object.ReferenceEquals(c, colAladad)) AndAlso colFatoraKmia.Visible Then
                    c.VisibleIndex = colFatoraKmia.VisibleIndex - 1
                    Continue For
                End If
                ' A column missing from the order array yields -1. The backward loop then does
                ' nothing and the forward loop scans the whole array.
                Dim start As Integer = System.Array.IndexOf(order, c)
                Dim done = False
                For k As Integer = start - 1 To 0 Step -1
                    If order(k).Visible AndAlso Not System.Object.ReferenceEquals(order(k), c) Then
                        c.VisibleIndex = order(k).VisibleIndex + 1 : done = True : Exit For
                    End If
                Next
                If Not done Then
                    For k As Integer = start + 1 To order.Length - 1
                        If order(k).Visible AndAlso Not System.Object.ReferenceEquals(order(k), c) Then
                            c.VisibleIndex = order(k).VisibleIndex : Exit For
                        End If
                    Next
                End If
            Next
        Finally
            GridView1.EndUpdate()
        End Try
    End Sub

    Private Sub EntryShowSettingColumns()
        ' Only adds columns. colAltol, colAlard and colAladad are added when Sheet_ShowCysarex is
        ' 1, colMaxUnitKmia when Sheet_ShowMaxUnityKmia is 1, and colSlahiaDate on slahia forms.
        ' In each case the column must be hidden and showable by the user.
        Dim toAdd As New List(Of GridColumn)()
        If OBJ.ToDec(Sheet_ShowCysarex, Nothing) = 1 Then
            For Each c In {colAltol, colAlard, colAladad}
                If Not c.Visible AndAlso c.OptionsColumn.AllowShowHide Then toAdd.Add(c)
            Next
        End If
        If OBJ.ToDec(Sheet_ShowMaxUnityKmia, Nothing) = 1 AndAlso Not colMaxUnitKmia.Visible AndAlso colMaxUnitKmia.OptionsColumn.AllowShowHide Then toAdd.Add(colMaxUnitKmia)
        If IsSlahiaForm AndAlso Not colSlahiaDate.Visible AndAlso colSlahiaDate.OptionsColumn.AllowShowHide Then toAdd.Add(colSlahiaDate)
        EntryShowColumns(toAdd)
    End Sub

#End Region

#Region "WATCHER"

    Private Function EntryNavActive() As Boolean
        If Not _entryRowReady OrElse Me.IsDisposed OrElse Me.Disposing Then Return False
        ' With the item editor in the bar, navigation needs a nonzero ItemID, a document not shown
        ' as deleted, and no lock. Otherwise EntryRowWanted decides.
        If _entryItemInBar Then Return OBJ.ToDec(ItemID.Text, Nothing) <> 0 AndAlso Not DeletedDocumentLable.Visible AndAlso Not FastGrid_DocumentLocked()
        Return EntryRowWanted()
    End Function

    Friend Sub EntryNoteMouse(handle As System.IntPtr)
        If Not _entryRowReady OrElse Me.IsDisposed OrElse Me.Disposing Then Return
        ' Clicks that resolve to no control or to another form are ignored. A click on this form
        ' clears _entryItemFresh and the popup that Enter recorded.
        Dim c = System.Windows.Forms.Control.FromChildHandle(handle)
        If c Is Nothing OrElse Not System.Object.ReferenceEquals(c.FindForm(), Me) Then Return
        _entryItemFresh = False
        _entryEnterPopupFrom = Nothing
    End Sub

    Private Function EntryStopOf(target As Control) As Control
        ' Walks up the parents until it reaches a registered stop, so the handle of a child
        ' control inside an editor resolves to the owning editor.
        Dim c As Control = target
        While c IsNot Nothing
            If _entryStopRanks.ContainsKey(c) Then Return c
            c = c.Parent
        End While
        Return Nothing
    End Function

    Private Function EntryIsStop(editor As Control, column As GridColumn) As Boolean
        ' A stop needs a visible, non-denied column and a visible, non-read-only BaseEdit other
        ' than ItemBarcode. Every ancestor up to EntryRowHost must also be enabled.
        If column Is Nothing OrElse Not column.Visible OrElse _entryDenied.Contains(column) Then Return False
        Dim e = TryCast(editor, BaseEdit)
        If e Is Nothing OrElse System.Object.ReferenceEquals(e, ItemBarcode) OrElse Not e.Visible OrElse e.Properties.ReadOnly Then Return False
        Dim c As Control = e
        While c IsNot Nothing AndAlso Not System.Object.ReferenceEquals(c, EntryRowHost)
            If Not c.Enabled Then Return False
            c = c.Parent
        End While
        Return e.CanFocus
    End Function

    Private Function EntryStopOrder() As List(Of Control)
        ' Item and add slots are skipped. ItemBarcode always takes index 0, which is why callers
        ' treat order(1) as the first real stop.
        Dim pairs As New List(Of System.Collections.Generic.KeyValuePair(Of Integer, Control))
        For Each s In _entrySlots
            If s.IsItem OrElse s.IsAdd Then Continue For
            For Each kv In s.Editors
                If EntryIsStop(kv.Key, kv.Value) Then pairs.Add(New System.Collections.Generic.KeyValuePair(Of Integer, Control)(kv.Value.VisibleIndex, kv.Key))
            Next
        Next
        Dim list As New List(Of Control)()
        list.Add(CType(ItemBarcode, Control))
        ' Sorted by column position; for example, editors at columns 7, 3 and 5 come out as 3, 5,
        ' 7. OrderBy is stable, so ties keep slot order.
        For Each p In pairs.OrderBy(Function(q) q.Key)
            list.Add(p.Value)
        Next
        Return list
    End Function


    Friend Sub EntryNoteEnterKey(handle As System.IntPtr)
        ' Records, when Enter is noted, whether the owning stop's popup is open.
        ' EntryRow_StopKeyDown reads and clears this, so an Enter that closes a popup does not
        ' also move focus.
        _entryEnterPopupFrom = Nothing
        If Not _entryRowReady OrElse _entryStopRanks Is Nothing OrElse Me.IsDisposed OrElse Me.Disposing Then Return
        Dim c = System.Windows.Forms.Control.FromChildHandle(handle)
        If c Is Nothing OrElse Not System.Object.ReferenceEquals(c.FindForm(), Me) Then Return
        Dim stop_ = EntryStopOf(c)
        If stop_ Is Nothing Then Return
        Dim popup = TryCast(stop_, PopupBaseEdit)
        If popup IsNot Nothing AndAlso popup.IsPopupOpen Then _entryEnterPopupFrom = stop_
    End Sub

    Private Sub EntryRow_StopKeyDown(sender As Object, e As KeyEventArgs)
        ' Only an unhandled, unmodified Enter is navigated.
        If e.KeyCode <> Keys.Return OrElse e.Handled OrElse e.Alt OrElse e.Control OrElse e.Shift Then Return
        Dim source = TryCast(sender, Control)
        If source Is Nothing OrElse Not _entryRowReady OrElse Me.IsDisposed OrElse Me.Disposing Then Return
        Dim popup = TryCast(source, PopupBaseEdit)
        Dim popupOpen As Boolean = System.Object.ReferenceEquals(_entryEnterPopupFrom, source) OrElse (popup IsNot Nothing AndAlso popup.IsPopupOpen)
        _entryEnterPopupFrom = Nothing
        If popupOpen Then Return
        If Not EntryNavActive() Then Return
        ' Enter in an empty UnitName is left unhandled.
        If System.Object.ReferenceEquals(source, UnitName) AndAlso UnitName.Text.Trim.Length = 0 Then Return
        ' The key is swallowed before the pending check, so while an item entry is pending, Enter
        ' does nothing.
        e.Handled = True
        e.SuppressKeyPress = True
        If HasPendingItemEntry() Then Return
        Dim expected = EntryExpectedStop(source, True)
        ' With no next stop, Enter saves the item through the save button's click handler.
        If expected IsNot Nothing Then EntryFocusStop(expected) Else EntrySaveFromEnter()
    End Sub

    Private Sub EntryFocusStop(target As Control)
        If target Is Nothing OrElse Me.IsDisposed OrElse Me.Disposing OrElse Not target.CanFocus Then Return
        target.Select()
        Dim t = TryCast(target, TextEdit)
        ' Selecting all text lets typing replace the value of the editor that just got focus.
        If t IsNot Nothing Then t.SelectAll()
    End Sub

    Private Sub EntrySaveFromEnter()
        If Me.IsDisposed OrElse Me.Disposing Then Return
        If HasPendingItemEntry() Then Return
        BtnSaveItemButton_Click(BtnSaveItem, EventArgs.Empty)
    End Sub

    Private Function EntryFocusFirstStopAfterPick() As Boolean
        If Not EntryNavActive() Then Return False
        Dim order = EntryStopOrder()
        ' Fewer than two entries means no stop exists after the barcode, so the caller gets False.
        If order.Count < 2 Then Return False
        _entryItemFresh = False
        EntryFocusStop(order(1))
        Return True
    End Function

    Private Function EntryEnterFromItemBox() As Boolean
        If Not EntryNavActive() OrElse OBJ.ToDec(ItemID.Text, Nothing) = 0 Then Return False
        Dim order = EntryStopOrder()
        ' With an item chosen, goes to the first stop, or saves directly when there is none.
        ' Returns True whenever it acts.
        If order.Count >= 2 Then EntryFocusStop(order(1)) Else EntrySaveFromEnter()
        Return True
    End Function


    Friend Function EntryHandleBackKey(handle As System.IntPtr, repeated As Boolean) As Boolean
        If Not _entryRowReady OrElse _entryStopRanks Is Nothing OrElse Me.IsDisposed OrElse Me.Disposing Then Return False
        Dim c = System.Windows.Forms.Control.FromChildHandle(handle)
        If c Is Nothing OrElse Not System.Object.ReferenceEquals(c.FindForm(), Me) Then Return False
        Dim ctrl = EntryStopOf(c)
        If ctrl Is Nothing OrElse System.Object.ReferenceEquals(ctrl, ItemBarcode) OrElse System.Object.ReferenceEquals(ctrl, BtnSaveItem) Then Return False
        If (System.Windows.Forms.Control.ModifierKeys And (Keys.Shift Or Keys.Control Or Keys.Alt)) <> 0 OrElse Not EntryNavActive() Then Return False
        Dim edit = TryCast(ctrl, BaseEdit)
        If edit Is Nothing Then Return False
        Dim popup = TryCast(ctrl, PopupBaseEdit)
        If popup IsNot Nothing AndAlso popup.IsPopupOpen Then Return False
        ' Backspace moves back only from an empty stop. Sum counts as empty whatever its text; any
        ' other non-empty editor returns False so the key deletes normally.
        If Not System.Object.ReferenceEquals(ctrl, Sum) AndAlso edit.Text.Trim.Length <> 0 Then Return False
        ' A held key is consumed without moving, so one long press does not skip across several
        ' stops.
        If Not repeated Then
            Dim expected = EntryExpectedStop(ctrl, False)
            If expected IsNot Nothing Then EntryFocusStop(expected)
        End If
        Return True
    End Function

    Friend Function EntryNoteArrowKey(handle As System.IntPtr, key As Integer, repeated As Boolean) As Boolean
        Dim source As Control = Nothing
        Dim backward As Boolean = False
        If Not _entryRowReady OrElse _entryStopRanks Is Nothing OrElse Me.IsDisposed OrElse Me.Disposing Then Return False
        Dim c = System.Windows.Forms.Control.FromChildHandle(handle)
        If c Is Nothing OrElse Not System.Object.ReferenceEquals(c.FindForm(), Me) Then Return False
        source = EntryStopOf(c)
        If source Is Nothing Then Return False
        If (System.Windows.Forms.Control.ModifierKeys And (Keys.Shift Or Keys.Control Or Keys.Alt)) <> 0 OrElse Not EntryNavActive() Then Return False
        ' Backward only when key equals 37; any other value is treated as forward.
        backward = key = 37

        If System.Object.ReferenceEquals(source, BtnSaveItem) OrElse System.Object.ReferenceEquals(source, Sum) Then
            ' From the save button or Sum, the key is consumed and focus is queued back to Sum.
            If Not repeated AndAlso Not HasPendingItemEntry() Then QueueEntryRedirect(source, Function() Sum)
            Return True
        End If
        If repeated Then Return False

        If System.Object.ReferenceEquals(source, ItemBarcode) Then
            ' On the barcode box, navigation needs a chosen item and a box that still shows that
            ' item rather than a new search.
            If OBJ.ToDec(ItemID.Text, Nothing) = 0 OrElse Not EntryItemBoxIdle() Then Return False
        End If

        Dim popup = TryCast(source, PopupBaseEdit)
        If popup IsNot Nothing AndAlso popup.IsPopupOpen Then Return False

        Dim editBox = TryCast(source, TextEdit)
        If editBox Is Nothing OrElse editBox.SelectionLength <> 0 Then Return False


        ' The caret and text are captured before the editor processes the key. The queued check
        ' moves focus only if the key changed neither, meaning the caret was already at the end
        ' (forward) or at 0 (backward). For example, with text "12", caret 2 and a forward arrow,
        ' focus moves; with caret 1, the caret becomes 2 and the check aborts.
        Dim caret As Integer = editBox.SelectionStart
        Dim boxText As String = editBox.Text

        Try
            Me.BeginInvoke(Sub()
                               If Me.IsDisposed OrElse Me.Disposing Then Return
                               If editBox.Text <> boxText OrElse editBox.SelectionStart <> caret OrElse editBox.SelectionLength <> 0 Then Return
                               If Not (Not backward AndAlso caret = boxText.Length) AndAlso Not (backward AndAlso caret = 0) Then Return
                               If Not EntryNavActive() Then Return
                               Dim destination = EntryExpectedStop(source, Not backward)
                               If destination IsNot Nothing Then EntryFocusStop(destination)
                           End Sub)
        Catch
        End Try
        ' Always False, so the editor handles the arrow itself first.
        Return False
    End Function

    Private Function EntryItemBoxIdle() As Boolean
        ' The box is idle when its trimmed text is empty or matches the loaded box text, the item
        ' name or the item number, ignoring case.
        Dim t As String = If(EntryTypedText(), String.Empty).Trim()
        If t.Length = 0 Then Return True
        If System.String.Equals(t, _entryLoadedBoxText, System.StringComparison.OrdinalIgnoreCase) Then Return True
        Dim named As String = If(ItemName.Text, String.Empty).Trim()
        If System.String.Equals(t, named, System.StringComparison.OrdinalIgnoreCase) Then Return True
        Return System.String.Equals(t, EntryItemNumberText(), System.StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function EntryExpectedStop([from] As Control, forward As Boolean) As Control
        Dim order = EntryStopOrder()
        Dim i As Integer = order.IndexOf([from])
        ' Backward stops at index 1, so it never returns ItemBarcode.
        If i >= 0 Then
            If forward Then
                Return If(i + 1 < order.Count, order(i + 1), Nothing)
            Else
                Return If(i - 1 >= 1, order(i - 1), Nothing)
            End If
        End If
        ' A source that is not in the list falls back to column positions; BtnSaveItem uses
        ' colEntrySave. For example, from column 4 with stops at columns 2 and 6, forward returns
        ' 6 and backward returns 2.
        Dim column = If(System.Object.ReferenceEquals([from], CType(BtnSaveItem, Control)), CType(colEntrySave, GridColumn), EntryColumnOf([from]))
        If column Is Nothing OrElse Not column.Visible Then Return Nothing
        If forward Then
            For k As Integer = 1 To order.Count - 1
                Dim c = EntryColumnOf(order(k))
                If c IsNot Nothing AndAlso c.VisibleIndex > column.VisibleIndex Then Return order(k)
            Next
        Else
            For k As Integer = order.Count - 1 To 1 Step -1
                Dim c = EntryColumnOf(order(k))
                If c IsNot Nothing AndAlso c.VisibleIndex < column.VisibleIndex Then Return order(k)
            Next
        End If
        Return Nothing
    End Function

    Private Sub QueueEntryRedirect(source As Control, resolveTarget As System.Func(Of Control))
        Try
            ' Focus moves after the current key message finishes. Disposal and the navigation
            ' state are re-checked, and the target is resolved only then. A failed queue is
            ' ignored.
            Me.BeginInvoke(Sub()
                               If Me.IsDisposed OrElse Me.Disposing Then Return
                               If Not EntryNavActive() Then Return
                               Dim wanted = resolveTarget()
                               If wanted IsNot Nothing Then EntryFocusStop(wanted)
                           End Sub)
        Catch
        End Try
    End Sub

#End Region

End Class
