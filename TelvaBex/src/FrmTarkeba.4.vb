' Manages the component grid and the product (Montaj) quantity and unit fields of the Tarkeba
' form. A component is picked through FrmSearchItem: it is either added as a new row or, if
' already listed, has its quantity raised by one. Units are picked through FrmSearch, and keyboard
' handling covers Enter on the quantity column, the Delete key and the form's function keys. The
' _lookupOpening flag stops a second item lookup from opening while one is already open. Each
' change ends in RecalculateAllComponentsAndTotals or RecalculateComponentRowAndTotals, and
' _recalculatingTarkeba keeps the grid handlers from reacting to changes made during a
' recalculation.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Partial Public Class FrmTarkeba
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns the component row that was added or updated, or Nothing when the lookup is refused,
    ''' cancelled or rejected. A product must already be chosen (MontajID non-zero). returnRow is
    ''' used only on the failure paths, where it is passed to RestoreComponentLookupFocus.
    ''' </summary>
    Private Function AddComponentFromLookup(returnRow As DataRow) As DataRow
        If OBJ.ToDec(MontajID.Text) = 0 Then
            XtraMessageBox.Show("عذراً... يجب إختيار المنتج أولاً", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            FocusProductNameDeferred()
            Return Nothing
        End If

        ' Re-entry guard: if a lookup dialog is already open, for example from a queued Enter
        ' action, return quietly without showing a message.
        If _lookupOpening Then
            Return Nothing
        End If

        Dim ComponentItemID As Int64 = 0
        ' The flag is set before the dialog opens and cleared in Finally, so an exception from the
        ' dialog cannot leave it stuck; callers also clear it in their Catch blocks.
        _lookupOpening = True
        Try
            Using frm As New FrmSearchItem()
                frm.RememberStateKey = "FrmTarkeba|Component"
                frm.ShowDialog()
                ComponentItemID = OBJ.ToDec(frm.ItemID)
            End Using
        Finally
            _lookupOpening = False
        End Try

        ' A zero item ID ends the lookup with no change, and focus handling goes back through
        ' RestoreComponentLookupFocus.
        If ComponentItemID = 0 Then
            RestoreComponentLookupFocus(returnRow)
            Return Nothing
        End If

        ' Items whose ItemType is 1 are refused with a warning that service items cannot be added
        ' to the composition.
        If CDbl(OBJ.GetValue("SELECT ItemType FROM TblItem WHERE ItemID=" & ComponentItemID, "ItemType")) = 1 Then
            XtraMessageBox.Show("عذراً... نوع هذا الصنف خدمـة, لا يمكن إضافته للتركيبة", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            RestoreComponentLookupFocus(returnRow)
            Return Nothing
        End If

        ' Called on GridDt_1 before any row is read or written, since the branches below write
        ' CardItemCost and ComponentUnitKmia.
        EnsureCostColumns(GridDt_1)

        ' Duplicate picks do not add a second row: the matching row's EnterKmia goes up by one
        ' (for example 2 becomes 3). Its cost and its unit factor for its current UnitID are then
        ' re-read from the database. Deleted rows are skipped because reading their current values
        ' throws.
        For Each existingRow As DataRow In GridDt_1.Rows
            If existingRow.RowState <> DataRowState.Deleted AndAlso OBJ.ToDec(existingRow("ItemID")) = ComponentItemID Then
                existingRow("EnterKmia") = OBJ.ToDec(existingRow("EnterKmia")) + 1D
                existingRow("CardItemCost") = OBJ.ToDec(OBJ.GetValue("SELECT ItemCost FROM TblItem WHERE ItemID=" & ComponentItemID, "ItemCost"))
                existingRow("ComponentUnitKmia") = OBJ.ToDec(OBJ.GetValue("SELECT UnitKmia FROM TblUnity WHERE ItemID=" & ComponentItemID & " AND UnitID=" & OBJ.ToDec(existingRow("UnitID")), "UnitKmia"))
                RecalculateAllComponentsAndTotals()
                Return existingRow
            End If
        Next

        Dim DefaultUnitID As Int64 = 0
        Dim DefaultUnitName As String = ""
        Dim DefaultUnitKmia As Decimal = 0

        ' Only the unit flagged UnitDefult=1 is used, taken from the first matching row, with
        ' UnitKmia formatted to four decimals before ToDec. Without a default unit the item cannot
        ' be added.
        Dim dtUnit = OBJ.GetDataTable("SELECT FORMAT(UnitKmia, '0.0000') AS UnitKmia, FORMAT(UnitSar, 'n3') AS UnitSar, * FROM TblUnity WHERE ItemID=" & ComponentItemID & " AND UnitDefult=1")
        If Not dtUnit Is Nothing AndAlso dtUnit.Rows.Count > 0 Then
            DefaultUnitID = dtUnit.Rows(0)("UnitID")
            DefaultUnitName = dtUnit.Rows(0)("UnitName")
            DefaultUnitKmia = OBJ.ToDec(dtUnit.Rows(0)("UnitKmia"))
        Else
            XtraMessageBox.Show("عذراً... لا توجد وحدة إفتراضية لهذا الصنف", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            RestoreComponentLookupFocus(returnRow)
            Return Nothing
        End If

        ' Each new row copies the product header values (MontajID, MontajKmia, MontajUnitID) and
        ' starts with EnterKmia 1. ItemKmia, kmia and TarkebaItemCost start at zero, and this
        ' method sets them to nothing else.
        Dim newrow As DataRow = GridDt_1.NewRow()
        newrow("MontajID") = OBJ.ToDec(MontajID.Text)
        newrow("MontajKmia") = OBJ.ToDec(MontajKmia.Text)
        newrow("MontajUnitID") = OBJ.ToDec(MontajUnitID.Text)
        newrow("ItemID") = ComponentItemID
        newrow("ItemName") = OBJ.GetValue("SELECT ItemName FROM TblItem WHERE ItemID=" & ComponentItemID, "ItemName")
        newrow("UnitID") = DefaultUnitID
        newrow("UnitName") = DefaultUnitName
        newrow("EnterKmia") = 1D
        newrow("ItemKmia") = 0D
        newrow("kmia") = 0D
        newrow("ItemType") = OBJ.GetValue("SELECT ItemType FROM TblItem WHERE ItemID=" & ComponentItemID, "ItemType")
        newrow("CardItemCost") = OBJ.ToDec(OBJ.GetValue("SELECT ItemCost FROM TblItem WHERE ItemID=" & ComponentItemID, "ItemCost"))
        newrow("ComponentUnitKmia") = DefaultUnitKmia
        newrow("TarkebaItemCost") = 0D
        GridDt_1.Rows.Add(newrow)

        RecalculateAllComponentsAndTotals()
        Return newrow
    End Function

    ''' <summary>
    ''' Toolbar path into the lookup. On success the quantity cell of the returned row (new or
    ''' updated) gets focus. Any exception clears _lookupOpening, is reported, and sends focus back
    ''' to the product quantity.
    ''' </summary>
    Private Sub add_item_1_Click(sender As Object, e As EventArgs) Handles add_item_1.Click
        Try
            Dim newCurrentRow As DataRow = AddComponentFromLookup(Nothing)
            If Not newCurrentRow Is Nothing Then
                FocusComponentQuantityDeferred(newCurrentRow)
            End If
        Catch ex As Exception
            _lookupOpening = False
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmTarkeba.add_item_1_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            FocusProductQuantityDeferred()
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when the focused row has a non-null, non-zero ItemID. AcceptChanges right after
    ''' DeleteRow removes the row from GridDt_1 instead of leaving it in the Deleted state, but it
    ''' also marks every other pending change in the table as accepted.
    ''' </summary>
    Private Sub Bar_item_delete_1_ItemClick(sender As Object, e As ItemClickEventArgs) Handles Bar_item_delete_1.ItemClick
        If IsNothing(GridView1.GetFocusedRowCellValue(colItemID)) Then Exit Sub
        If OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID)) <> 0 Then
            GridView1.DeleteRow(GridView1.FocusedRowHandle)
            GridDt_1.AcceptChanges()
            RecalculateAllComponentsAndTotals()
        End If
    End Sub

    ''' <summary>
    ''' When a product unit is set, MontajKmia is MontajItemKmia times MontajUnitKmia, formatted to
    ''' four decimals: 3 with a factor of 12 gives 36.0000. Any exception is ignored, and then no
    ''' recalculation runs.
    ''' </summary>
    Private Sub montaj_ItemKmia_TextChanged(sender As Object, e As EventArgs) Handles MontajItemKmia.TextChanged
        Try
            If MontajUnitName.Text.Trim <> "" Then MontajKmia.Text = OBJ.ToDec(OBJ.ToDec(MontajItemKmia.Text) * OBJ.ToDec(MontajUnitKmia.Text), "0.0000")
            RecalculateAllComponentsAndTotals()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The grid quantity editor filters keystrokes through OBJ.AllowDicemal with 11, while the
    ''' product quantity box below uses 3.
    ''' </summary>
    Private Sub G_TxtEdit_KeyPress(sender As Object, e As KeyPressEventArgs) Handles G_TxtEdit.KeyPress
        Dim Xper As TextEdit = TryCast(sender, TextEdit)
        OBJ.AllowDicemal(Xper, e, 11)
    End Sub

    Private Sub montaj_ItemKmia_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MontajItemKmia.KeyPress
        OBJ.AllowDicemal(MontajItemKmia, e, 3)
    End Sub

    ''' <summary>
    ''' Enter is swallowed, and the Leave logic runs first to normalise the product quantity. When a
    ''' product is chosen, the component lookup then runs inside the action handed to
    ''' QueueEnterAction instead of directly in this handler, with the same error handling as the
    ''' toolbar button.
    ''' </summary>
    Private Sub montaj_ItemKmia_KeyDown(sender As Object, e As KeyEventArgs) Handles MontajItemKmia.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            e.SuppressKeyPress = True
            montaj_ItemKmia_Leave(Nothing, Nothing)
            If OBJ.ToDec(MontajID.Text) <> 0 Then
                QueueEnterAction(Sub()
                                     Try
                                         Dim newCurrentRow As DataRow = AddComponentFromLookup(Nothing)
                                         If Not newCurrentRow Is Nothing Then
                                             FocusComponentQuantityDeferred(newCurrentRow)
                                         End If
                                     Catch ex As Exception
                                         _lookupOpening = False
                                         FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmTarkeba.montaj_ItemKmia_KeyDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
                                         FocusProductQuantityDeferred()
                                     End Try
                                 End Sub)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A zero quantity on a chosen product becomes 1. The text is then reformatted with the "n3"
    ''' pattern, so 2.5 shows as 2.500, and totals are recalculated.
    ''' </summary>
    Private Sub montaj_ItemKmia_Leave(sender As Object, e As EventArgs) Handles MontajItemKmia.Leave
        If OBJ.ToDec(MontajItemKmia.Text) = 0 And OBJ.ToDec(MontajID.Text) <> 0 Then MontajItemKmia.Text = OBJ.ToDec(1, "0.0000")
        MontajItemKmia.Text = OBJ.ToDec(MontajItemKmia.Text, "n3")
        RecalculateAllComponentsAndTotals()
    End Sub

    ''' <summary>
    ''' Opens the double-clicked item as the current product. The ID is read before BtnNew_Click
    ''' runs, assigned to MontajID afterwards, and then loaded through btn_Search_Click.
    ''' </summary>
    Private Sub GridView2_DoubleClick(sender As Object, e As EventArgs) Handles GridView2.DoubleClick
        Try
            If GridView2.GetFocusedRowCellValue(colItemID_2) = Nothing Then Exit Sub

            Dim Myid As Object = GridView2.GetFocusedRowCellValue(colItemID_2)
            BtnNew_Click(Nothing, Nothing, False)

            MontajID.Text = Myid
            btn_Search_Click(Nothing, Nothing)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmTarkeba.GridView2_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Any editor value that is Nothing or renders as an empty string is marked invalid, whatever
    ''' the column.
    ''' </summary>
    Private Sub GridView1_ValidatingEditor(sender As Object, e As BaseContainerValidateEditorEventArgs) Handles GridView1.ValidatingEditor
        Dim currentView As DevExpress.XtraGrid.Views.Base.ColumnView = DirectCast(sender, DevExpress.XtraGrid.Views.Base.ColumnView)
        Dim currentColumn As DevExpress.XtraGrid.Columns.GridColumn = If(TryCast(e, DevExpress.XtraGrid.Views.Grid.EditFormValidateEditorEventArgs)?.Column, currentView.FocusedColumn)

        If IsNothing(e.Value) OrElse e.Value.ToString() = "" Then
            e.Valid = False
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking the unit cell of a row that has an ItemID opens that item's units. The price
    ''' column is UnitSar times the currency's CurrSarf, from a LEFT JOIN on TblCurrency.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Dim arg As DevExpress.Utils.DXMouseEventArgs = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
        Dim pt As GridHitInfo = TryCast(sender, GridView).CalcHitInfo(arg.Location)
        ' Clicks outside a data row are ignored. With no column under the pointer the name becomes
        ' "N/A", which never matches colUnitName.
        If pt.InRow = False Then Exit Sub

        Dim ColumnName As String = If(pt.Column Is Nothing, "N/A", pt.Column.Name)

        If GridView1.GetFocusedRowCellDisplayText(colItemID) <> "" Then
            If ColumnName = colUnitName.Name Then
                Dim ItemID As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
                Dim UnitName As Object = GridView1.GetFocusedRowCellDisplayText(colUnitName)
                If ItemID = 0 Then Exit Sub
                Using frm As New FrmSearch()

                ' Exit Sub inside this Using block still disposes the dialog.
                Dim unitQuery As String = "SELECT UnitID AS i, UnitID AS no, UnitName AS name, UnitKmia AS Col5, (UnitSar * d.CurrSarf) AS Col6 FROM TblUnity a  JOIN TblItem b On a.ItemID=b.ItemID LEFT JOIN TblCurrency d ON b.ItemCurrID = d.CurrID WHERE a.ItemID=" & ItemID
                frm.Query = unitQuery
                frm.GridView1.Columns.ColumnByName("colName").Caption = "الوحدة"
                frm.GridView1.Columns.ColumnByName("colCol5").Visible = True
                frm.GridView1.Columns.ColumnByName("colCol5").Caption = "معامل التحويل"
                frm.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
                frm.GridView1.Columns.ColumnByName("colCol6").Visible = True
                frm.GridView1.Columns.ColumnByName("colCol6").Caption = "الـسـعـر"
                frm.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
                frm.ShowDialog()
                If frm.ReturnedNo = 0 Then Exit Sub
                Dim componentRow As DataRow = GetComponentRow(GridView1.FocusedRowHandle)
                If componentRow Is Nothing Then Exit Sub

                ' The chosen unit ID, name and conversion factor go straight into the DataRow.
                ' Recalculation is passed False because the quantity itself did not change.
                EnsureCostColumns(componentRow.Table)
                componentRow("UnitID") = OBJ.ToDec(frm.ReturnedNo)
                componentRow("UnitName") = frm.ReturnedName
                componentRow("ComponentUnitKmia") = OBJ.ToDec(frm.ReturnedCol5)
                RecalculateComponentRowAndTotals(componentRow, False)
                FocusComponentQuantityDeferred(componentRow)
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Changes made while _recalculatingTarkeba is set, and changes to the index column, are
    ''' ignored. The second argument is True only when the EnterKmia column was edited. Exceptions
    ''' are dropped.
    ''' </summary>
    Private Sub GridView1_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView1.CellValueChanged
        If _recalculatingTarkeba OrElse e.Column Is Nothing OrElse e.Column.Name = colIndex.Name Then Exit Sub
        Try
            Dim componentRow As DataRow = GetComponentRow(e.RowHandle)
            If componentRow Is Nothing Then Exit Sub
            RecalculateComponentRowAndTotals(componentRow, e.Column.Name = colEnterKmia.Name)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged
        If _recalculatingTarkeba Then Exit Sub
        RecalculateAllComponentsAndTotals()
    End Sub

    ''' <summary>
    ''' Unbound numbering is based on the data source index, so the first source row shows 1 even if
    ''' the grid is sorted differently.
    ''' </summary>
    Private Sub GridView1_CustomUnboundColumnData(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles GridView1.CustomUnboundColumnData
        If e.Column Is colIndex AndAlso e.IsGetData Then
            e.Value = e.ListSourceRowIndex + 1
        End If
    End Sub

    ''' <summary>
    ''' Returns True when it took ownership of an Enter key in the EnterKmia column, and False
    ''' otherwise so callers can handle other keys. While an Enter transition is pending or a lookup
    ''' is open, the key is swallowed and nothing else happens.
    ''' </summary>
    Private Function HandleComponentQuantityEnter(e As KeyEventArgs) As Boolean
        If e Is Nothing OrElse e.KeyCode <> Keys.Enter OrElse GridView1.FocusedColumn IsNot colEnterKmia Then Return False
        e.Handled = True
        e.SuppressKeyPress = True

        If _enterTransitionPending OrElse _lookupOpening Then Return True

        ' PostEditor and UpdateCurrentRow push the typed quantity into the DataRow first; without
        ' them the recalculation would read the old value.
        GridView1.PostEditor()
        GridView1.UpdateCurrentRow()
        Dim componentRow As DataRow = GetComponentRow(GridView1.FocusedRowHandle)
        If componentRow Is Nothing Then Return True

        RecalculateComponentRowAndTotals(componentRow, True)
        QueueEnterAction(Sub() FocusItemLookup())

        Return True
    End Function

    ''' <summary>
    ''' The KeyDown handler is detached from the previous editor before attaching to the new one,
    ''' and it is attached only for the EnterKmia column, so it is never attached twice.
    ''' </summary>
    Private Sub GridView1_ShownEditor(sender As Object, e As EventArgs) Handles GridView1.ShownEditor
        If Not _activeQuantityEditor Is Nothing Then
            RemoveHandler _activeQuantityEditor.KeyDown, AddressOf ComponentQuantityEditor_KeyDown
        End If

        _activeQuantityEditor = GridView1.ActiveEditor
        If Not _activeQuantityEditor Is Nothing AndAlso GridView1.FocusedColumn Is colEnterKmia Then
            AddHandler _activeQuantityEditor.KeyDown, AddressOf ComponentQuantityEditor_KeyDown
        End If
    End Sub

    ''' <summary>
    ''' Detaching on hide keeps the handler from staying on an editor the grid has closed.
    ''' </summary>
    Private Sub GridView1_HiddenEditor(sender As Object, e As EventArgs) Handles GridView1.HiddenEditor
        If Not _activeQuantityEditor Is Nothing Then
            RemoveHandler _activeQuantityEditor.KeyDown, AddressOf ComponentQuantityEditor_KeyDown
            _activeQuantityEditor = Nothing
        End If
    End Sub

    Private Sub ComponentQuantityEditor_KeyDown(sender As Object, e As KeyEventArgs)
        HandleComponentQuantityEnter(e)
    End Sub

    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        HandleComponentQuantityEnter(e)
    End Sub

    ''' <summary>
    ''' Enter in the quantity column is handled first; the Delete key deletes the focused component
    ''' row.
    ''' </summary>
    Private Sub GridControl1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridControl1.KeyDown
        If HandleComponentQuantityEnter(e) Then Exit Sub
        If e.KeyCode = Keys.Delete Then Bar_item_delete_1_ItemClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' When EnterKmia gets focus it is given G_TxtEdit, whose KeyPress handler applies the decimal
    ''' filter.
    ''' </summary>
    Private Sub GridView1_FocusedColumnChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedColumnChangedEventArgs) Handles GridView1.FocusedColumnChanged
        If Not IsNothing(e.FocusedColumn) Then
            If e.FocusedColumn.Name = colEnterKmia.Name Then
                GridView1.Columns.ColumnByName(e.FocusedColumn.Name).ColumnEdit = G_TxtEdit
            End If
        End If

        If Not IsNothing(e.PrevFocusedColumn) Then
        End If
    End Sub

    ''' <summary>
    ''' The delete button marks the click and clears the unit fields through UnitName_KeyDown with a
    ''' Delete key. The mark is paired with ConsumeDeleteButtonClick in UnitName_Click.
    ''' </summary>
    Private Sub MontajUnitName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles MontajUnitName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            UnitName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim ItemID As Object = OBJ.ToDec(MontajID.Text)
        Using frm As New FrmSearch()
        Dim unitQuery As String = "SELECT UnitID AS i, UnitID AS no, UnitName AS name, UnitKmia AS Col5, (UnitSar * d.CurrSarf) AS Col6 FROM TblUnity a  JOIN TblItem b On a.ItemID=b.ItemID LEFT JOIN TblCurrency d ON b.ItemCurrID = d.CurrID WHERE a.ItemID=" & ItemID
        frm.Query = unitQuery
        frm.GridView1.Columns.ColumnByName("colName").Caption = "الوحدة"
        frm.GridView1.Columns.ColumnByName("colCol5").Visible = True
        frm.GridView1.Columns.ColumnByName("colCol5").Caption = "معامل التحويل"
        frm.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        frm.GridView1.Columns.ColumnByName("colCol6").Visible = True
        frm.GridView1.Columns.ColumnByName("colCol6").Caption = "الـسـعـر"
        frm.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        frm.ShowDialog()
        ' After a unit is chosen, both quantities reset to 1.0000. montaj_ItemKmia_TextChanged is
        ' then called directly so MontajKmia becomes 1 times the new factor and totals are
        ' recalculated.
        If frm.ReturnedNo = 0 Then Exit Sub
        MontajUnitID.Text = frm.ReturnedNo
        MontajUnitName.Text = frm.ReturnedName
        MontajUnitKmia.Text = frm.ReturnedCol5
        MontajItemKmia.Text = "1.0000"
        MontajKmia.Text = "1.0000"
        montaj_ItemKmia_TextChanged(Nothing, Nothing)
        End Using
    End Sub

    Private Sub UnitName_KeyDown(sender As Object, e As KeyEventArgs) Handles MontajUnitName.KeyDown
        ' VB's And binds tighter than Or, so this reads (Enter with an empty unit) Or Up Or Down;
        ' any of these opens the unit dialog.
        If e.KeyCode = Keys.Enter And Me.MontajUnitName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            MontajUnitName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso MontajUnitName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            MontajUnitID.Text = ""
            MontajUnitName.Text = ""
            MontajUnitKmia.Text = ""
            MontajItemKmia.Text = ""
            MontajKmia.Text = ""
            RecalculateAllComponentsAndTotals()
        End If
    End Sub
    Private Sub UnitName_Click(sender As Object, e As EventArgs) Handles MontajUnitName.Click
        ' A click produced by the delete button is consumed here and does not reopen the unit
        ' dialog.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If MontajUnitName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then MontajUnitName_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Shortcuts: F10 saves, F12 deletes, F1 starts a new record (passing True), and F2 prints.
    ''' </summary>
    Private Sub Frm_tarkeba_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F10 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then
            BtnDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing, True)
        ElseIf e.KeyCode = Keys.F2 Then
            btn_print_Click(Nothing, Nothing)
        End If
    End Sub

End Class
