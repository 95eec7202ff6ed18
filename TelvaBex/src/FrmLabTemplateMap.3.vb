' Handles two grids: a directory of lab services, and the field list of the template being edited.
' Focusing a directory row drives ServiceSelector, unless switching would drop an unsaved edit.
' Directory rows are reordered within their section, by Ctrl+Up/Down or by drag-drop, through
' ReorderDirectory, which saves the order and reloads the catalog. Field rows are reordered
' through MoveField and MoveFieldTo, which rewrite DisplayOrder as 1..n; outside edit mode they
' first call EnsureEditing to open the current template for editing. The shared flags creating,
' copying and editingSource describe the edit state, and loading suppresses selection handling.
Imports System.Globalization
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmLabTemplateMap
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Keeps ServiceSelector in step with the focused directory row. In edit mode, the selector is
    ''' left alone if it already shows this service or shows none. If the draft has changes, the
    ''' switch is blocked and a hint is shown. An unchanged edit is quietly closed before the
    ''' switch.
    ''' </summary>
    Private Sub SelectDirectoryService()
        If loading Then Return
        Dim row = DirectoryView.GetFocusedDataRow()
        If row Is Nothing Then Return
        Dim id = Convert.ToInt64(row("ItemID"), CultureInfo.InvariantCulture)
        If creating Then
            Dim currentId = SelectedId(ServiceSelector)
            If currentId <= 0 OrElse currentId = id Then Return
            ' في وضع الإنشاء لا يُتجاهل دليل المحرر تلقائيًا؛ نحافظ على المسودة ونظهر حالتها بوضوح.
            If EditHasChanges() Then
                StatusLabel.Text = "تعديل القالب المعروض لم يُحفظ بعد: اضغط «حفظ»، أو «المزيد» ثم «تحديث» لتجاهله. النقر المزدوج على تحليل يضيفه حقلًا إلى القالب."
                Return
            End If
            ' Clearing all three flags leaves edit mode, so the selection change below is no
            ' longer guarded.
            creating = False
            copying = False
            editingSource = 0
        End If
        ' Skips the assignment when the selector already holds this service.
        If SelectedId(ServiceSelector) <> id Then ServiceSelector.EditValue = id
    End Sub

    ''' <summary>
    ''' Reports whether the current edit differs from what is stored. Outside edit mode it returns
    ''' False. A new template (editingSource 0), a copy, or a missing field table always counts as
    ''' changed. For an existing template, it checks pending field-table changes first and then
    ''' compares the header editors with the source row. A missing column, anything other than
    ''' exactly one source row, or any exception also counts as changed, so in doubt the draft is
    ''' kept.
    ''' </summary>
    Private Function EditHasChanges() As Boolean
        If Not creating Then Return False
        If copying OrElse editingSource <= 0 OrElse fields Is Nothing Then Return True
        Try
            ' Commits the value in the open cell editor into the DataTable, so GetChanges can see
            ' it.
            FieldView.CloseEditor()
            FieldView.UpdateCurrentRow()
            If fields.GetChanges() IsNot Nothing Then Return True

            Dim templates = TryCast(TemplateSelector.Properties.DataSource, DataTable)
            If templates Is Nothing Then Return True
            For Each column In {"TemplateName", "TemplateTitle", "TemplateKind", "PrintNote", "TubeTypeID"}
                If Not templates.Columns.Contains(column) Then Return True
            Next

            Dim rows = templates.Select("IDNumber=" & editingSource.ToString(CultureInfo.InvariantCulture))
            If rows.Length <> 1 Then Return True
            Dim source = rows(0)
            ' Name and title are compared ordinally and untrimmed, so a change in case or spacing
            ' counts as a change. The print note below is compared after trimming both sides.
            If Not String.Equals(NameEditor.Text, Convert.ToString(source("TemplateName"), CultureInfo.CurrentCulture), StringComparison.Ordinal) Then Return True
            If Not String.Equals(TitleEditor.Text, Convert.ToString(source("TemplateTitle"), CultureInfo.CurrentCulture), StringComparison.Ordinal) Then Return True
            If Not String.Equals(KindCode(), Convert.ToString(source("TemplateKind"), CultureInfo.InvariantCulture), StringComparison.Ordinal) Then Return True
            If Not String.Equals(PrintNoteEditor.Text.Trim(), Convert.ToString(source("PrintNote"), CultureInfo.CurrentCulture).Trim(), StringComparison.Ordinal) Then Return True
            ' A null TubeTypeID becomes 0 and a negative one is clamped to 0 before the
            ' comparison. For example, a stored -1 is compared as 0.
            Dim sourceTubeTypeId = If(source.IsNull("TubeTypeID"), 0L, Convert.ToInt64(source("TubeTypeID"), CultureInfo.InvariantCulture))
            Return SelectedId(TubeTypeSelector) <> Math.Max(sourceTubeTypeId, 0L)
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Moves sourceItem to targetItem's position within their shared EiadaNo section. It is
    ''' rejected for non-positive ids, the same item, edit mode, or different sections. The
    ''' section's ids are taken in table row order, reordered by LabServiceOrderService.Reorder, and
    ''' saved. The catalog is then reloaded, and focus returns to the moved service and the
    ''' previously focused field. Failures are shown in the status label.
    ''' </summary>
    Friend Sub ReorderDirectory(sourceItem As Long, targetItem As Long)
        If sourceItem <= 0 OrElse targetItem <= 0 Then Return
        If sourceItem = targetItem Then StatusLabel.Text = "أُفلت التحليل على نفسه؛ لم يتغير الترتيب." : Return
        If creating Then StatusLabel.Text = "احفظ القالب أو ألغِ التعديل قبل ترتيب الخدمات." : Return

        Dim source = TryCast(DirectoryGrid.DataSource, DataTable)
        If source Is Nothing Then Return
        Try
            Dim rows = source.Rows.Cast(Of DataRow)().ToList()
            Dim moved = rows.FirstOrDefault(Function(row) Convert.ToInt64(row("ItemID"), CultureInfo.InvariantCulture) = sourceItem)
            Dim target = rows.FirstOrDefault(Function(row) Convert.ToInt64(row("ItemID"), CultureInfo.InvariantCulture) = targetItem)
            If moved Is Nothing OrElse target Is Nothing Then Return

            Dim eiadaNo = Convert.ToInt64(moved("EiadaNo"), CultureInfo.InvariantCulture)
            ' Only rows of the same section may be reordered against each other.
            If eiadaNo <> Convert.ToInt64(target("EiadaNo"), CultureInfo.InvariantCulture) Then StatusLabel.Text = "يُرتَّب التحليل داخل قسمه فقط." : Return
            Dim orderedIds = LabServiceOrderService.Reorder(
                rows.Where(Function(row) Convert.ToInt64(row("EiadaNo"), CultureInfo.InvariantCulture) = eiadaNo).
                    Select(Function(row) Convert.ToInt64(row("ItemID"), CultureInfo.InvariantCulture)).ToList(),
                sourceItem, targetItem)

            ' Read before saving and refreshing, so the field focus can be put back afterwards.
            Dim focusedFieldKey = Me.FocusedFieldKey()
            LabServiceOrderService.SaveOrder(ConnectionString, orderedIds, CurrentUser, eiadaNo)

            RefreshCatalog(SelectedId(TemplateSelector))
            RestoreSelection(sourceItem, focusedFieldKey)
            StatusLabel.Text = "حُفظ ترتيب التحاليل ويُطبَّق على إدخال النتائج والطباعة والملصق."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.ReorderDirectory", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+Up/Down targets the neighbouring row handle. For example, focus on handle 3 with
    ''' Ctrl+Up targets handle 2. At either end GetDataRow finds no row, so nothing moves, but the
    ''' key is still consumed.
    ''' </summary>
    Private Sub DirectoryKey(sender As Object, e As KeyEventArgs) Handles DirectoryGrid.ProcessGridKey
        If e.Control AndAlso (e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down) Then
            e.Handled = True
            Dim row = DirectoryView.GetFocusedDataRow()
            Dim target = DirectoryView.GetDataRow(DirectoryView.FocusedRowHandle + If(e.KeyCode = Keys.Up, -1, 1))
            If row IsNot Nothing AndAlso target IsNot Nothing Then
                ReorderDirectory(Convert.ToInt64(row("ItemID"), CultureInfo.InvariantCulture), Convert.ToInt64(target("ItemID"), CultureInfo.InvariantCulture))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records a candidate drag on each left press outside edit mode. It is reset to 0 first, so a
    ''' stale item can never start a drag. Negative handles, which are not data rows, are ignored.
    ''' </summary>
    Private Sub DirectoryMouseDown(sender As Object, e As MouseEventArgs) Handles DirectoryView.MouseDown
        directoryDragItem = 0
        If e.Button <> MouseButtons.Left OrElse creating Then Return
        Dim hit = DirectoryView.CalcHitInfo(e.Location)
        If hit.InRow AndAlso hit.RowHandle >= 0 Then
            Dim row = DirectoryView.GetDataRow(hit.RowHandle)
            If row IsNot Nothing Then directoryDragItem = Convert.ToInt64(row("ItemID"), CultureInfo.InvariantCulture) : directoryDragStart = e.Location
        End If
    End Sub

    ''' <summary>
    ''' A drag starts only once the pointer leaves the system drag rectangle around the press point.
    ''' The item is cleared before DoDragDrop, so one press starts at most one drag.
    ''' </summary>
    Private Sub DirectoryMouseMove(sender As Object, e As MouseEventArgs) Handles DirectoryView.MouseMove
        If directoryDragItem <= 0 OrElse e.Button <> MouseButtons.Left OrElse
           (Math.Abs(e.X - directoryDragStart.X) <= SystemInformation.DragSize.Width AndAlso
            Math.Abs(e.Y - directoryDragStart.Y) <= SystemInformation.DragSize.Height) Then Return
        Dim id = directoryDragItem : directoryDragItem = 0
        DirectoryGrid.DoDragDrop(New DataObject("VelratoLabServiceRow", id.ToString(CultureInfo.InvariantCulture)), DragDropEffects.Move)
    End Sub

    ''' <summary>
    ''' Shows the move cursor only outside edit mode and only for this form's own service-row
    ''' format.
    ''' </summary>
    Private Sub DirectoryDragOver(sender As Object, e As DragEventArgs) Handles DirectoryGrid.DragOver
        e.Effect = If(Not creating AndAlso e.Data.GetDataPresent("VelratoLabServiceRow"), DragDropEffects.Move, DragDropEffects.None)
    End Sub

    ''' <summary>
    ''' Parses the id back from its invariant string. It converts the screen drop point to grid
    ''' client coordinates for the hit test, and leaves the section check to ReorderDirectory.
    ''' </summary>
    Private Sub DirectoryDragDrop(sender As Object, e As DragEventArgs) Handles DirectoryGrid.DragDrop
        If creating OrElse Not e.Data.GetDataPresent("VelratoLabServiceRow") Then Return
        Dim sourceItem As Long
        If Not Long.TryParse(Convert.ToString(e.Data.GetData("VelratoLabServiceRow"), CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, sourceItem) Then Return
        Dim hit = DirectoryView.CalcHitInfo(DirectoryGrid.PointToClient(New Point(e.X, e.Y)))
        If hit.InRow AndAlso hit.RowHandle >= 0 Then
            Dim target = DirectoryView.GetDataRow(hit.RowHandle)
            If target IsNot Nothing Then ReorderDirectory(sourceItem, Convert.ToInt64(target("ItemID"), CultureInfo.InvariantCulture))
        End If
    End Sub

    ''' <summary>
    ''' Starts a blank template after ConfirmDiscard. The template selection is cleared with loading
    ''' set, so selection handlers ignore the change. Because editingSource is 0, EditHasChanges
    ''' treats this draft as changed until it is saved. The field table is new, and its new-item row
    ''' sits at the bottom.
    ''' </summary>
    Private Sub NewClicked(sender As Object, e As EventArgs) Handles BtnNew.Click
        If Not ConfirmDiscard() Then Return
        loading = True : TemplateSelector.EditValue = Nothing : loading = False
        creating = True : copying = False : editingSource = 0
        NameEditor.Text = "" : TitleEditor.Text = "" : PrintNoteEditor.Text = ""
        KindSelector.SelectedIndex = 1
        fields = NewFields()
        fieldsTemplateId = 0
        FieldGrid.DataSource = fields
        FieldView.OptionsBehavior.Editable = True
        FieldView.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
        ShowFieldColumns(True) : BtnSave.Enabled = True : NameEditor.Focus()
        StatusLabel.Text = "قالب جديد لم يُحفظ بعد. انقر مرتين على تحليل في القائمة لإضافته إلى القالب."
    End Sub

    ''' <summary>
    ''' Opens the selected service's current template for editing. Both ids must be set, and the
    ''' service row's TemplateID must equal the selected template; otherwise an exception carries
    ''' the message to the status label. Fields are read fresh and rebound, and editingSource
    ''' records the template that EditHasChanges compares against. The focused field key is taken
    ''' before rebinding and restored afterwards.
    ''' </summary>
    Private Sub EditClicked(sender As Object, e As EventArgs) Handles BtnEdit.Click
        If Not ConfirmDiscard() Then Return
        Try
            Dim serviceId = SelectedId(ServiceSelector), templateId = SelectedId(TemplateSelector)
            Dim serviceSource = TryCast(ServiceSelector.Properties.DataSource, DataTable)
            If serviceId <= 0 OrElse templateId <= 0 OrElse serviceSource Is Nothing Then
                Throw New InvalidOperationException("اختر خدمة مختبر وقالبها الحالي أولاً.")
            End If
            Dim serviceRows = serviceSource.Select("ItemID=" & serviceId.ToString(CultureInfo.InvariantCulture))
            If serviceRows.Length <> 1 OrElse Convert.ToInt64(serviceRows(0)("TemplateID"), CultureInfo.InvariantCulture) <> templateId Then
                Throw New InvalidOperationException("القالب المختار لا يخص هذه الخدمة. اختر الخدمة مجدداً.")
            End If
            Dim focusedFieldKey = Me.FocusedFieldKey()
            fields = LabTemplateSettingsService.ReadFields(ConnectionString, templateId, CurrentUser)
            FieldGrid.DataSource = fields
            creating = True : copying = False : editingSource = templateId
            FieldView.OptionsBehavior.Editable = True : FieldView.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
            ShowFieldColumns(True) : RestoreSelection(0, focusedFieldKey) : BtnSave.Enabled = True
            StatusLabel.Text = "عدّل الحقول أو انقر مرتين على تحليل لإضافته، ورتّبها بالسحب أو Ctrl+↑/↓، ثم احفظ. تُحفظ نسخة جديدة دون تغيير نتائج المرضى السابقة."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.EditClicked", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rows marked Deleted stay in the table until changes are accepted, so they are left out of
    ''' the count here.
    ''' </summary>
    Private Function ActiveFieldCount() As Integer
        If fields Is Nothing Then Return 0
        Return fields.Rows.Cast(Of DataRow)().Count(Function(row) row.RowState <> DataRowState.Deleted)
    End Function

    Private Sub DeleteFieldClicked(sender As Object, e As EventArgs) Handles BtnDeleteField.Click
        DeleteFocusedField()
    End Sub

    ''' <summary>
    ''' Ctrl+Up/Down moves a field only while no cell editor is open, so the editor keeps its own
    ''' arrow keys. Delete with no modifiers removes a field only in edit mode.
    ''' </summary>
    Private Sub FieldGridKey(sender As Object, e As KeyEventArgs) Handles FieldGrid.ProcessGridKey
        If e.Control AndAlso (e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down) AndAlso
           (creating OrElse CanReorder()) AndAlso Not FieldView.IsEditing Then
            e.Handled = True : MoveField(If(e.KeyCode = Keys.Up, -1, 1)) : Return
        End If
        If e.KeyCode = Keys.Delete AndAlso e.Modifiers = Keys.None AndAlso creating AndAlso Not FieldView.IsEditing Then
            e.Handled = True : DeleteFocusedField()
        End If
    End Sub

    ''' <summary>
    ''' Reordering needs at least two live fields and both a template and a service selected.
    ''' </summary>
    Private Function CanReorder() As Boolean
        Return fields IsNot Nothing AndAlso ActiveFieldCount() > 1 AndAlso SelectedId(TemplateSelector) > 0 AndAlso SelectedId(ServiceSelector) > 0
    End Function

    ''' <summary>
    ''' Enters edit mode through EditClicked when reordering is possible. It returns creating
    ''' because EditClicked can fail, report in the status label, and leave edit mode off.
    ''' </summary>
    Private Function EnsureEditing() As Boolean
        If creating Then Return True
        If Not CanReorder() Then Return False
        EditClicked(Nothing, EventArgs.Empty)
        Return creating
    End Function

    ''' <summary>
    ''' Outside edit mode this needs a focused field and a successful EnsureEditing. EditClicked
    ''' rebinds the fields and restores focus by key, so the focused row is read only afterwards.
    ''' For example, with [A,B,C] and B focused, offset -1 gives index 1 and target 0, so the order
    ''' becomes [B,A,C] numbered 1,2,3. Moves past either end are ignored.
    ''' </summary>
    Friend Sub MoveField(offset As Integer)
        If fields Is Nothing Then Return
        If Not creating AndAlso (FocusedFieldKey().Length = 0 OrElse Not EnsureEditing()) Then StatusLabel.Text = "اختر خدمة لها قالب ثم السطر الذي تريد نقله." : Return
        FieldView.CloseEditor() : FieldView.UpdateCurrentRow()
        Dim row = FieldView.GetFocusedDataRow()
        If row Is Nothing OrElse row.RowState = DataRowState.Deleted Then Return
        Dim ordered = OrderedFields(), index = ordered.IndexOf(row), target = index + offset
        If index < 0 OrElse target < 0 OrElse target >= ordered.Count Then Return
        ordered.RemoveAt(index) : ordered.Insert(target, row) : RenumberFields(ordered) : FocusField(row)
    End Sub

    ''' <summary>
    ''' Handles point into the grid as it was before EditClicked reloads the fields. So outside edit
    ''' mode both FieldKeys are read first and located again afterwards.
    ''' </summary>
    Friend Sub MoveFieldTo(sourceHandle As Integer, targetHandle As Integer)
        If fields Is Nothing OrElse sourceHandle = targetHandle Then Return
        If Not creating Then
            Dim sourceHandleRow = FieldView.GetDataRow(sourceHandle)
            Dim targetRow = FieldView.GetDataRow(targetHandle)
            If sourceHandleRow Is Nothing OrElse targetRow Is Nothing Then Return
            Dim sourceKey = Convert.ToString(sourceHandleRow("FieldKey"), CultureInfo.InvariantCulture)
            Dim targetKey = Convert.ToString(targetRow("FieldKey"), CultureInfo.InvariantCulture)
            If Not EnsureEditing() Then Return
            sourceHandle = FieldView.LocateByValue("FieldKey", sourceKey)
            targetHandle = FieldView.LocateByValue("FieldKey", targetKey)
            If sourceHandle < 0 OrElse targetHandle < 0 OrElse sourceHandle = targetHandle Then Return
        End If
        FieldView.CloseEditor() : FieldView.UpdateCurrentRow()
        Dim source = FieldView.GetDataRow(sourceHandle)
        Dim target = FieldView.GetDataRow(targetHandle)
        If source Is Nothing OrElse target Is Nothing OrElse source Is target Then Return
        Dim ordered = OrderedFields()
        If Not ordered.Remove(source) Then Return
        Dim index = ordered.IndexOf(target)
        If index < 0 Then Return
        ' The index is found after removal. When dragging down, the row lands after the target;
        ' when dragging up, before it. For example, [A,B,C,D] with A (handle 0) dropped on C
        ' (handle 2) gives [B,C,A,D], while D (3) dropped on B (1) gives [A,D,B,C].
        If sourceHandle < targetHandle Then index += 1
        ordered.Insert(index, source) : RenumberFields(ordered) : FocusField(source)
    End Sub

    ''' <summary>
    ''' Sorts the live rows by DisplayOrder, with nulls last. Ties keep table order through IndexOf
    ''' on the unsorted list. Callers check that fields is set.
    ''' </summary>
    Private Function OrderedFields() As List(Of DataRow)
        Dim rows = fields.Rows.Cast(Of DataRow)().Where(Function(row) row.RowState <> DataRowState.Deleted).ToList()
        Return rows.OrderBy(Function(row) If(row.IsNull("DisplayOrder"), Integer.MaxValue, Convert.ToInt32(row("DisplayOrder"), CultureInfo.InvariantCulture))).
                   ThenBy(Function(row) rows.IndexOf(row)).ToList()
    End Function

    ''' <summary>
    ''' Writes 1..n only where the value differs, so rows already in place stay unmodified for
    ''' GetChanges.
    ''' </summary>
    Private Sub RenumberFields(ordered As List(Of DataRow))
        For index = 0 To ordered.Count - 1
            If ordered(index).IsNull("DisplayOrder") OrElse Convert.ToInt32(ordered(index)("DisplayOrder"), CultureInfo.InvariantCulture) <> index + 1 Then
                ordered(index)("DisplayOrder") = index + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Locates the row by FieldKey rather than by a stored handle.
    ''' </summary>
    Private Sub FocusField(row As DataRow)
        Dim handle = FieldView.LocateByValue("FieldKey", row("FieldKey"))
        If handle >= 0 Then FieldView.FocusedRowHandle = handle
    End Sub

    ''' <summary>
    ''' Returns an empty key when there is no usable row. Reading a Deleted or Detached row's
    ''' current value would throw.
    ''' </summary>
    Private Function FocusedFieldKey() As String
        Dim row = FieldView.GetFocusedDataRow()
        If row Is Nothing OrElse row.RowState = DataRowState.Deleted OrElse row.RowState = DataRowState.Detached OrElse row.IsNull("FieldKey") Then Return ""
        Return Convert.ToString(row("FieldKey"), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Each part is skipped for a non-positive id or an empty key. A key or id that is no longer
    ''' found leaves the focus unchanged.
    ''' </summary>
    Friend Sub RestoreSelection(itemId As Long, fieldKey As String)
        If itemId > 0 Then
            Dim handle = DirectoryView.LocateByValue("ItemID", itemId)
            If handle >= 0 Then
                DirectoryView.FocusedRowHandle = handle
                DirectoryView.MakeRowVisible(handle)
            End If
        End If
        If Not String.IsNullOrEmpty(fieldKey) Then
            Dim handle = FieldView.LocateByValue("FieldKey", fieldKey)
            If handle >= 0 Then
                FieldView.FocusedRowHandle = handle
                FieldView.MakeRowVisible(handle)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Integer.MinValue marks "no drag" because grid row handles can be negative. Only non-negative
    ''' data-row handles are recorded.
    ''' </summary>
    Private Sub FieldMouseDown(sender As Object, e As MouseEventArgs) Handles FieldView.MouseDown
        dragHandle = Integer.MinValue
        If e.Button <> MouseButtons.Left OrElse Not (creating OrElse CanReorder()) Then Return
        Dim hit = FieldView.CalcHitInfo(e.Location)
        If hit.InRow AndAlso hit.RowHandle >= 0 Then dragHandle = hit.RowHandle : dragStart = e.Location
    End Sub

    ''' <summary>
    ''' No drag starts while a cell editor is open. The row handle itself travels as the drag
    ''' payload.
    ''' </summary>
    Private Sub FieldMouseMove(sender As Object, e As MouseEventArgs) Handles FieldView.MouseMove
        If FieldView.IsEditing OrElse dragHandle = Integer.MinValue OrElse e.Button <> MouseButtons.Left OrElse
           (Math.Abs(e.X - dragStart.X) <= SystemInformation.DragSize.Width AndAlso
            Math.Abs(e.Y - dragStart.Y) <= SystemInformation.DragSize.Height) Then Return
        Dim source = dragHandle : dragHandle = Integer.MinValue
        FieldGrid.DoDragDrop(New DataObject("VelratoLabFieldRow", source), DragDropEffects.Move)
    End Sub

    Private Sub FieldDragOver(sender As Object, e As DragEventArgs) Handles FieldGrid.DragOver
        e.Effect = If((creating OrElse CanReorder()) AndAlso e.Data.GetDataPresent("VelratoLabFieldRow"), DragDropEffects.Move, DragDropEffects.None)
    End Sub

    ''' <summary>
    ''' MoveFieldTo handles entering edit mode when the drop happens outside it.
    ''' </summary>
    Private Sub FieldDragDrop(sender As Object, e As DragEventArgs) Handles FieldGrid.DragDrop
        If Not (creating OrElse CanReorder()) OrElse Not e.Data.GetDataPresent("VelratoLabFieldRow") Then Return
        Dim source = Convert.ToInt32(e.Data.GetData("VelratoLabFieldRow"), CultureInfo.InvariantCulture)
        Dim hit = FieldView.CalcHitInfo(FieldGrid.PointToClient(New Point(e.X, e.Y)))
        If hit.InRow AndAlso hit.RowHandle >= 0 Then MoveFieldTo(source, hit.RowHandle)
    End Sub
End Class
