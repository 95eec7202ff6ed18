' Handles editing of the operations grid. A picked service or technician is written onto the
' focused VelratoMarbleOperationDraft in _draft.Operations, and the matching DataRow in _rows is
' kept in step. Each change sets _dirty, records the OperationID in _touched and keeps one empty
' trailing row ready for entry. The _binding flag marks rows written by code, so CellValueChanged
' ignores them. Snapshots taken when editing starts let saved rows be compared with their loaded
' state. The form's close paths and key handling route Enter, arrow, Insert and digit keys to
' navigation, row and edge handlers.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmMarbleEditor
    Inherits DevExpress.XtraEditors.XtraForm

#Region "سد رخام"

    ''' <summary>
    ''' Applies a catalog service to the focused operation. The row takes the service's unit, price
    ''' and category, and its technician and wage are cleared, because rates belong to a service. A
    ''' technician is filled in automatically only when exactly one rate is eligible; with zero or
    ''' several, the user must choose. The method ends by marking the row touched, refreshing
    ''' derived cells and ensuring a trailing row that inherits the selected edges.
    ''' </summary>
    Private Sub ApplyServiceToFocusedRow(service As VelratoMarbleServiceDefinition)
        If service Is Nothing OrElse Not service.Enabled Then Return
        Dim operation As VelratoMarbleOperationDraft = FocusedOperation()
        If operation Is Nothing Then Return

        '   تصحيح خدمة خط مباشر، لا استبدال عملية
        If IsDirectServiceRow(operation) AndAlso operation.ServiceItemID > 0 AndAlso operation.ServiceItemID <> service.ServiceItemID Then
            _applyNote = DirectServiceLockedText
            UpdateStatus()
            Return
        End If

        '   اختيار خدمة مختلفة لعملية محفوظة = استبدال لا تعديل
        ReplaceSavedOperation(operation, service.ServiceItemID, GridViewOperations.GetFocusedDataRow())
        operation.ServiceItemID = service.ServiceItemID
        operation.ServiceName = service.ServiceName
        operation.SalesUnit = service.SalesUnit
        operation.SellingPrice = service.SellingPrice
        operation.Category = service.EffectiveCategory
        ' WageUnit is left untouched here. It changes only if ApplyTechnician runs below.
        operation.TechnicianTreeID = 0
        operation.TechnicianName = ""
        operation.WageKind = SilaMarbleRateKind.Value
        operation.WageRate = 0D
        operation.ManualWageQuantity = Nothing

        Dim eligible As List(Of VelratoMarbleTechnicianRate) = EligibleRates(service.ServiceItemID)
        If eligible.Count = 1 Then ApplyTechnician(operation, eligible(0))

        _dirty = True
        ' Uses the OperationID as it stands after ReplaceSavedOperation, which may have issued a
        ' new one.
        _touched.Add(operation.OperationID)
        UpdateFocusedRowDerived()
        EnsureTrailingRow(True)
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' True only when the draft has a DirectServiceLineID and this operation is that saved invoice
    ''' line. New rows have InvoiceLineID 0 and never match.
    ''' </summary>
    Private Function IsDirectServiceRow(operation As VelratoMarbleOperationDraft) As Boolean
        Return operation IsNot Nothing AndAlso _draft.DirectServiceLineID.HasValue _
               AndAlso operation.InvoiceLineID > 0 AndAlso operation.InvoiceLineID = _draft.DirectServiceLineID.Value
    End Function

    '   الاستبدال يلغي ربط النسخة المحفوظة لأن الحفظ سيبقيها للمسح والإدراج
    Private Sub ReplaceSavedOperation(operation As VelratoMarbleOperationDraft, newServiceItemID As Long, row As System.Data.DataRow)
        ' Only saved operations (InvoiceLineID > 0) that already have a service and are switching
        ' to a different one become replacements. All other cases return unchanged.
        If operation Is Nothing OrElse operation.InvoiceLineID <= 0 OrElse operation.ServiceItemID <= 0 _
           OrElse operation.ServiceItemID = newServiceItemID Then Return
        ' An existing ReplacesInvoiceLineID is kept, so the link stays on the line first loaded.
        If operation.ReplacesInvoiceLineID <= 0 Then operation.ReplacesInvoiceLineID = operation.InvoiceLineID
        operation.InvoiceLineID = 0
        ' A new ID detaches the operation from its snapshot, which is keyed by OperationID, so
        ' AtSnapshot returns False for it from now on.
        operation.OperationID = Guid.NewGuid()
        _touched.Add(operation.OperationID)
        If row IsNot Nothing Then
            Dim previous As Boolean = _binding
            ' Blocks OperationsCellValueChanged from reacting to this write. The previous value is
            ' restored, not False, because callers such as OperationsCellValueChanged may already
            ' be inside a binding block.
            _binding = True
            Try
                row("OperationID") = operation.OperationID
            Finally
                _binding = previous
            End Try
        End If
    End Sub

    '   لقطات بدء التحرير: مرجع إلغاء التراجع عن التعديلات المحفوظة
    Private Sub TakeSnapshots()
        ' Covers the drafts of every line, not only the current one. Rows that are unsaved or have
        ' no service get no snapshot, so AtSnapshot is False for them.
        _snapshots.Clear()
        For Each line As LineState In _lines
            For Each operation As VelratoMarbleOperationDraft In line.Draft.Operations
                If operation.InvoiceLineID > 0 AndAlso operation.ServiceItemID > 0 Then
                    _snapshots(operation.OperationID) = New OperationSnapshot() With {
                        .ServiceItemID = operation.ServiceItemID, .SalesUnit = operation.SalesUnit,
                        .TechnicianTreeID = operation.TechnicianTreeID, .WageUnit = operation.WageUnit,
                        .WageKind = operation.WageKind, .WageRate = operation.WageRate}
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' True only when all six recorded fields still equal the snapshot. Any change to service,
    ''' unit, technician or wage, or a new OperationID, makes it False.
    ''' </summary>
    Private Function AtSnapshot(operation As VelratoMarbleOperationDraft) As Boolean
        Dim snapshot As OperationSnapshot = Nothing
        If operation Is Nothing OrElse Not _snapshots.TryGetValue(operation.OperationID, snapshot) Then Return False
        Return snapshot.ServiceItemID = operation.ServiceItemID AndAlso snapshot.SalesUnit = operation.SalesUnit _
               AndAlso snapshot.TechnicianTreeID = operation.TechnicianTreeID AndAlso snapshot.WageUnit = operation.WageUnit _
               AndAlso snapshot.WageKind = operation.WageKind AndAlso snapshot.WageRate = operation.WageRate
    End Function

    ''' <summary>
    ''' True when the row still matches its saved state but its technician is no longer among the
    ''' eligible rates for its service. Once the user changes any snapshot field, the technician
    ''' stops being treated as a disabled saved one.
    ''' </summary>
    Private Function IsDisabledSavedTechnician(operation As VelratoMarbleOperationDraft) As Boolean
        Return operation IsNot Nothing AndAlso operation.TechnicianTreeID > 0 AndAlso AtSnapshot(operation) _
               AndAlso Not EligibleRates(operation.ServiceItemID).Any(Function(r) r.TechnicianTreeID = operation.TechnicianTreeID)
    End Function

    ''' <summary>
    ''' A non-positive ID clears technician and wage. A positive ID that has no eligible rate for
    ''' the row's service leaves the operation as it was, apart from the dirty flag.
    ''' </summary>
    Private Sub ApplyTechnicianToFocusedRow(technician As Long)
        Dim operation As VelratoMarbleOperationDraft = FocusedOperation()
        If operation Is Nothing Then Return
        _dirty = True
        If technician <= 0 Then
            operation.TechnicianTreeID = 0
            operation.TechnicianName = ""
            operation.WageKind = SilaMarbleRateKind.Value
            operation.WageRate = 0D
            operation.ManualWageQuantity = Nothing
        Else
            Dim rate As VelratoMarbleTechnicianRate = EligibleRates(operation.ServiceItemID).FirstOrDefault(Function(r) r.TechnicianTreeID = technician)
            If rate IsNot Nothing Then ApplyTechnician(operation, rate)
        End If
        UpdateFocusedRowDerived()
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' Copies the rate onto the operation and drops any manual wage quantity. Only for the primed
    ''' direct-service line whose wage unit equals its sales unit is the manual sales quantity
    ''' carried over: manual sales 12 with matching units gives wage quantity 12, while differing
    ''' units leave it Nothing.
    ''' </summary>
    Private Sub ApplyTechnician(operation As VelratoMarbleOperationDraft, rate As VelratoMarbleTechnicianRate)
        operation.TechnicianTreeID = rate.TechnicianTreeID
        operation.TechnicianName = rate.TechnicianName
        operation.WageUnit = rate.WageUnit
        operation.WageKind = rate.WageKind
        operation.WageRate = rate.WageRate
        operation.ManualWageQuantity = Nothing
        ' GetValueOrDefault yields 0 when the draft has no direct line, and the InvoiceLineID > 0
        ' test keeps that 0 from ever matching.
        If _primedDirectService AndAlso operation.InvoiceLineID > 0 AndAlso operation.InvoiceLineID = _draft.DirectServiceLineID.GetValueOrDefault() _
           AndAlso operation.ManualSalesQuantity.HasValue AndAlso rate.WageUnit = operation.SalesUnit Then
            operation.ManualWageQuantity = operation.ManualSalesQuantity
        End If
        SyncFreeBaseWage(operation)
    End Sub

    ''' <summary>
    ''' Applies only when the draft KeepsLineQuantity and the row has a service. The wage quantity
    ''' then mirrors the manual sales quantity if the units match, and is cleared otherwise. For
    ''' example, manual sales 5 in the same unit gives wage 5, while a different wage unit gives
    ''' Nothing.
    ''' </summary>
    Private Sub SyncFreeBaseWage(operation As VelratoMarbleOperationDraft)
        If _draft.KeepsLineQuantity AndAlso operation.ServiceItemID > 0 Then
            operation.ManualWageQuantity = If(operation.ManualSalesQuantity.HasValue AndAlso operation.WageUnit = operation.SalesUnit,
                                              operation.ManualSalesQuantity, CType(Nothing, Decimal?))
        End If
    End Sub

    ''' <summary>
    ''' Routes a user edit in one cell into the draft operation. Programmatic row writes are skipped
    ''' through _binding. SyncFreeBaseWage and the derived-cell refresh run for every column.
    ''' </summary>
    Private Sub OperationsCellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles GridViewOperations.CellValueChanged
        If _binding Then Return
        Dim row As System.Data.DataRow = GridViewOperations.GetDataRow(e.RowHandle)
        Dim operation As VelratoMarbleOperationDraft = OperationForRow(row)
        If row Is Nothing OrElse operation Is Nothing Then Return
        _dirty = True
        _touched.Add(operation.OperationID)

        ' The service cell carries the service ID. It is applied only when the edited row is the
        ' focused one, because ApplyServiceToFocusedRow works on FocusedOperation.
        If e.Column Is colServiceName Then
            Dim serviceID As Long = If(e.Value Is Nothing OrElse e.Value Is DBNull.Value, 0L,
                                       Convert.ToInt64(e.Value, Globalization.CultureInfo.InvariantCulture))
            If serviceID > 0 AndAlso serviceID <> operation.ServiceItemID Then
                Dim service As VelratoMarbleServiceDefinition = _catalog.Services.FirstOrDefault(Function(d) d.ServiceItemID = serviceID)
                If service IsNot Nothing AndAlso FocusedOperation() Is operation Then ApplyServiceToFocusedRow(service)
            End If
        ElseIf e.Column Is colQuantity Then
            ' Clearing the cell removes the manual quantity instead of storing zero.
            operation.ManualSalesQuantity = If(e.Value Is Nothing OrElse e.Value Is DBNull.Value, CType(Nothing, Decimal?), CType(CType(e.Value, Decimal), Decimal?))
        ElseIf e.Column Is colSellingPrice Then
            ' An emptied price cell keeps the previous price.
            If e.Value IsNot Nothing AndAlso e.Value IsNot DBNull.Value Then operation.SellingPrice = CType(e.Value, Decimal)
        ElseIf e.Column Is colTechnicianName Then
            ' Takes the ID from the row's TechnicianTreeID field. A null field clears the
            ' technician.
            Dim technicianID As Long = If(row.IsNull("TechnicianTreeID"), 0L, CType(row("TechnicianTreeID"), Long))
            ApplyTechnicianToFocusedRow(technicianID)
        ElseIf e.Column Is colWageUnit Then
            ' DBNull keeps the current unit. Numbers outside SilaMarbleUnit are ignored. A real
            ' change drops the manual wage quantity, since it was entered in the old unit.
            Dim unit As Integer = If(e.Value Is DBNull.Value, CInt(operation.WageUnit), Convert.ToInt32(e.Value))
            If System.Enum.IsDefined(GetType(SilaMarbleUnit), unit) AndAlso unit <> operation.WageUnit Then
                operation.WageUnit = CType(unit, SilaMarbleUnit)
                operation.ManualWageQuantity = Nothing
            End If
        End If

        SyncFreeBaseWage(operation)
        ' Derived values written back into the row would otherwise re-enter this handler.
        _binding = True
        Try
            UpdateRowDerived(row, operation)
        Finally
            _binding = False
        End Try
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' Only the quantity and selling-price cells accept arithmetic text; text that HasCalcOperator
    ''' does not flag goes to normal parsing. The evaluated result replaces the typed text. It must
    ''' be above 0 for quantity and at least 0 for price, so an expression evaluating to 0 is
    ''' rejected as a quantity but accepted as a price.
    ''' </summary>
    Private Sub OperationsValidatingEditor(sender As Object, e As DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs) Handles GridViewOperations.ValidatingEditor
        Dim column As GridColumn = GridViewOperations.FocusedColumn
        Dim isQuantity As Boolean = (column Is colQuantity)
        If Not isQuantity AndAlso Not (column Is colSellingPrice) Then Return
        Dim raw As String = Convert.ToString(e.Value, Globalization.CultureInfo.CurrentCulture)
        If String.IsNullOrWhiteSpace(raw) OrElse Not HasCalcOperator(raw) Then Return
        Dim result As Decimal = Nothing
        If Not EvaluateCalcText(raw, result) OrElse (isQuantity AndAlso result <= 0D) OrElse (Not isQuantity AndAlso result < 0D) Then
            e.Valid = False
            e.ErrorText = CalcErrorText
            Return
        End If
        e.Value = result
    End Sub

    Private Sub EditorInvalidValue(sender As Object, e As DevExpress.XtraEditors.Controls.InvalidValueExceptionEventArgs) Handles GridViewLines.InvalidValueException, GridViewOperations.InvalidValueException
        ' Shows the error to the user and also copies any error text to the status label.
        e.ExceptionMode = DevExpress.XtraEditors.Controls.ExceptionMode.DisplayError
        If Not String.IsNullOrEmpty(e.ErrorText) Then StatusLabel.Text = e.ErrorText
    End Sub

    ''' <summary>
    ''' A row without a service can edit only its service cell. The direct-service row's service
    ''' cell is locked with a status note. The wage unit can be edited only for Value-kind rates.
    ''' </summary>
    Private Sub OperationsShowingEditor(sender As Object, e As ComponentModel.CancelEventArgs) Handles GridViewOperations.ShowingEditor
        Dim operation As VelratoMarbleOperationDraft = FocusedOperation()
        If operation IsNot Nothing AndAlso operation.ServiceItemID <= 0 AndAlso GridViewOperations.FocusedColumn IsNot colServiceName Then
            e.Cancel = True
            Return
        End If
        If operation IsNot Nothing AndAlso GridViewOperations.FocusedColumn Is colServiceName AndAlso IsDirectServiceRow(operation) Then
            e.Cancel = True
            _applyNote = DirectServiceLockedText
            UpdateStatus()
            Return
        End If
        If GridViewOperations.FocusedColumn Is colWageUnit Then
            Dim wageOperation As VelratoMarbleOperationDraft = FocusedOperation()
            If wageOperation Is Nothing OrElse wageOperation.WageKind <> SilaMarbleRateKind.Value Then e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the lookup list each time the technician editor opens, so it matches the row's
    ''' service and can include a disabled saved technician. When the active editor is not a
    ''' LookUpEdit, the shared TechnicianLookup gets the list instead.
    ''' </summary>
    Private Sub OperationsShownEditor(sender As Object, e As EventArgs) Handles GridViewOperations.ShownEditor
        If GridViewOperations.FocusedColumn Is colTechnicianName Then
            Dim operation As VelratoMarbleOperationDraft = FocusedOperation()
            Dim editor As DevExpress.XtraEditors.LookUpEdit = TryCast(GridViewOperations.ActiveEditor, DevExpress.XtraEditors.LookUpEdit)
            Dim choices As System.Data.DataTable = TechnicianChoices(If(operation Is Nothing, 0L, operation.ServiceItemID), operation)
            If editor IsNot Nothing Then
                editor.Properties.DataSource = choices
            Else
                TechnicianLookup.DataSource = choices
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one row per eligible rate. RateText is filled only when _showWages is set. Percent
    ''' rates get a fixed suffix; other kinds get the base currency name, a slash and the wage unit
    ''' name.
    ''' </summary>
    Private Function TechnicianChoices(serviceID As Long, Optional operation As VelratoMarbleOperationDraft = Nothing) As System.Data.DataTable
        Dim table As New System.Data.DataTable()
        table.Columns.Add("TechnicianTreeID", GetType(Long))
        table.Columns.Add("TechnicianName", GetType(String))
        table.Columns.Add("RateText", GetType(String))
        For Each rate As VelratoMarbleTechnicianRate In EligibleRates(serviceID)
            Dim row As System.Data.DataRow = table.NewRow()
            row("TechnicianTreeID") = rate.TechnicianTreeID
            row("TechnicianName") = rate.TechnicianName
            row("RateText") = If(_showWages, VelratoMarbleMath.RateText(rate.WageKind, rate.WageRate) &
                                 If(rate.WageKind = SilaMarbleRateKind.Percent, " من صافي المصنعية", " " & BaseCurrencyName & " / " & VelratoMarbleMath.UnitName(rate.WageUnit)), "")
            table.Rows.Add(row)
        Next
        '   فني محفوظ عُطّل بعد الحفظ: النص يجمع اسمه مع لاحقة المعطل
        If IsDisabledSavedTechnician(operation) Then
            Dim row As System.Data.DataRow = table.NewRow()
            row("TechnicianTreeID") = operation.TechnicianTreeID
            row("TechnicianName") = operation.TechnicianName & DisabledSuffix
            row("RateText") = If(_showWages, WageRateCaption(operation), "")
            table.Rows.Add(row)
        End If
        Return table
    End Function

    ''' <summary>
    ''' Overrides display text for the listed columns. It finds the draft operation through the
    ''' OperationID stored in the list-source row, and leaves text unchanged when the key is missing
    ''' or is not a Guid.
    ''' </summary>
    Private Sub OperationsCustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles GridViewOperations.CustomColumnDisplayText
        If Not (e.Column Is colSalesUnit OrElse e.Column Is colEdges OrElse e.Column Is colQuantity OrElse e.Column Is colSellingPrice OrElse e.Column Is colSellingAmount OrElse e.Column Is colWageRate OrElse e.Column Is colWageUnit OrElse e.Column Is colWageAmount OrElse e.Column Is colTechnicianName) Then Return
        Dim key As Object = GridViewOperations.GetListSourceRowCellValue(e.ListSourceRowIndex, colOperationID)
        Dim operationID As Guid
        If key Is Nothing OrElse Not TypeOf key Is Guid Then Return
        operationID = CType(key, Guid)
        Dim operation As VelratoMarbleOperationDraft = _draft.Operations.FirstOrDefault(Function(d) d.OperationID = operationID)
        If operation Is Nothing Then Return
        '   خلايا فارغة للصف اللاحق.
        If (e.Column Is colSalesUnit OrElse e.Column Is colEdges OrElse e.Column Is colQuantity OrElse e.Column Is colSellingPrice OrElse e.Column Is colSellingAmount OrElse e.Column Is colWageRate OrElse e.Column Is colWageUnit OrElse e.Column Is colWageAmount) AndAlso operation.ServiceItemID <= 0 Then
            e.DisplayText = String.Empty : Return
        End If
        ' The hint appears only in the Edges cell that currently has focus, and only while that
        ' row has no edges.
        If e.Column Is colEdges AndAlso operation.Edges = SilaMarbleEdges.None AndAlso GridViewOperations.FocusedColumn Is colEdges AndAlso GridViewOperations.GetDataSourceRowIndex(GridViewOperations.FocusedRowHandle) = e.ListSourceRowIndex Then
            e.DisplayText = "اضغط 1 — 8" : Return
        End If
        If e.Column Is colSalesUnit OrElse e.Column Is colTechnicianName Then
            If e.Column Is colTechnicianName Then
                ' Technician text comes from the operation, not the cell, and gains DisabledSuffix
                ' for a disabled saved technician.
                e.DisplayText = If(operation.TechnicianTreeID > 0, operation.TechnicianName & If(IsDisabledSavedTechnician(operation), DisabledSuffix, ""), String.Empty)
            ElseIf e.Value IsNot Nothing AndAlso e.Value IsNot DBNull.Value AndAlso operation.ManualSalesQuantity.HasValue Then
                e.DisplayText = VelratoMarbleMath.UnitName(CType(e.Value, SilaMarbleUnit)) & " · يدوي"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends the draft first and then a DataRow filled from it, so draft order and table order
    ''' stay aligned. When _rows does not exist yet, only the draft is added.
    ''' </summary>
    Private Function AppendOperationRow(edges As SilaMarbleEdges) As VelratoMarbleOperationDraft
        Dim id As New VelratoMarbleOperationDraft() With {.Edges = edges}
        _draft.Operations.Add(id)
        If _rows IsNot Nothing Then
            Dim row As System.Data.DataRow = _rows.NewRow()
            FillRowFromOperation(row, id)
            _rows.Rows.Add(row)
        End If
        Return id
    End Function

    ''' <summary>
    ''' Direct-service drafts never get a trailing row. Otherwise one empty row is appended when the
    ''' list is empty or the last row has a service, so repeated calls never stack empty rows.
    ''' </summary>
    Private Sub EnsureTrailingRow(Optional inheritEdges As Boolean = False)
        If _draft.DirectServiceLineID.HasValue Then Return
        If _draft.Operations.Count <= 0 OrElse _draft.Operations(_draft.Operations.Count - 1).ServiceItemID > 0 Then
            AppendOperationRow(If(inheritEdges, EdgeDrawing.SelectedEdges, SilaMarbleEdges.None))
        End If
    End Sub

    ''' <summary>
    ''' Posts any open edit, then reuses the empty trailing row, giving it the currently selected
    ''' edges, or appends a new one. Focus then moves to the service cell of the last data row.
    ''' </summary>
    Private Sub AddOperationRow()
        If GridViewOperations.ActiveEditor IsNot Nothing Then GridViewOperations.PostEditor()
        Dim selectedEdges As SilaMarbleEdges = EdgeDrawing.SelectedEdges
        EnsureTrailingRow()
        Dim operation As VelratoMarbleOperationDraft = Nothing
        ' After EnsureTrailingRow the last row is normally empty. The operation stays Nothing when
        ' EnsureTrailingRow returned early for a direct-service draft or the last row already has
        ' a service; a new row is then appended directly.
        If _draft.Operations.Count > 0 AndAlso _draft.Operations(_draft.Operations.Count - 1).ServiceItemID <= 0 Then operation = _draft.Operations(_draft.Operations.Count - 1)
        If operation Is Nothing Then
            operation = AppendOperationRow(selectedEdges)
            _dirty = True
        Else
            operation.Edges = selectedEdges
            Dim row As System.Data.DataRow = If(_rows Is Nothing, Nothing, _rows.Rows.Cast(Of System.Data.DataRow)().FirstOrDefault(Function(r) DirectCast(r("OperationID"), Guid) = operation.OperationID))
            If row IsNot Nothing Then
                _binding = True
                Try
                    UpdateRowDerived(row, operation)
                Finally
                    _binding = False
                End Try
            End If
        End If
        If GridControlOperations IsNot Nothing AndAlso Not GridControlOperations.IsDisposed Then FocusCell(GridViewOperations.DataRowCount - 1, colServiceName)
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' Handles outside the data rows are ignored. When the grid has no handle or is hidden, only
    ''' the focused row and column are set and no editor opens. Otherwise an editable column opens
    ''' its editor: the technician column drops down its list, and text editors select their text.
    ''' </summary>
    Private Sub FocusCell(handle As Integer, column As GridColumn, Optional openEditor As Boolean = True)
        If GridControlOperations Is Nothing OrElse GridControlOperations.IsDisposed Then Return
        Dim view As GridView = GridViewOperations
        If handle < 0 OrElse handle >= view.DataRowCount Then Exit Sub
        Dim gridReady As Boolean = GridControlOperations.IsHandleCreated AndAlso GridControlOperations.Visible
        If gridReady AndAlso view.ActiveEditor Is Nothing Then GridControlOperations.Focus()
        view.FocusedRowHandle = handle
        If column Is Nothing Then Exit Sub
        view.FocusedColumn = column
        If gridReady Then view.MakeRowVisible(handle)
        If Not openEditor Then Exit Sub
        If gridReady AndAlso Not column.OptionsColumn.ReadOnly AndAlso column.OptionsColumn.AllowEdit Then
            view.ShowEditor()
            If view.ActiveEditor IsNot Nothing AndAlso Not view.ActiveEditor.ContainsFocus Then view.ActiveEditor.Focus()
            Dim popup As DevExpress.XtraEditors.PopupBaseEdit = TryCast(view.ActiveEditor, DevExpress.XtraEditors.PopupBaseEdit)
            If column Is colTechnicianName AndAlso popup IsNot Nothing Then
                popup.ShowPopup()
            Else
                Dim text As DevExpress.XtraEditors.TextEdit = TryCast(view.ActiveEditor, DevExpress.XtraEditors.TextEdit)
                If text IsNot Nothing Then text.SelectAll()
            End If
        End If
    End Sub

    Private Sub NewRowClick(sender As Object, e As System.EventArgs) Handles BtnNewRow.Click
        AddOperationRow()
    End Sub

    Private Sub DeleteRowClick(sender As Object, e As System.EventArgs) Handles BtnDeleteRow.Click
        ConfirmDeleteFocusedRow()
    End Sub

    Private Sub CancelClick(sender As Object, e As System.EventArgs) Handles BtnCancel.Click
        RequestCancel()
    End Sub

    '   الخروج بلا حفظ مرتبط دوماً بسؤال التأكيد
    Friend Sub RequestCancel()
        ' _closeApproved lets FormClosing skip asking a second time.
        If ConfirmDiscard() Then
            _closeApproved = True
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Skips the prompt when neither the operations nor the notes changed. A supplied DiscardAsker
    ''' replaces the message box, whose default button is No.
    ''' </summary>
    Private Function ConfirmDiscard() As Boolean
        If Not _dirty AndAlso Not _notesDirty Then Return True
        If DiscardAsker IsNot Nothing Then Return DiscardAsker.Invoke()
        Return XtraMessageBox.Show(Me, "إغلاق دون حفظ التعديلات؟", "المصنعيات",
                                   System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question,
                                   System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes
    End Function

    Private Sub FrmMarbleEditor_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only user-initiated closes that are not yet approved are checked. An OK dialog result
        ' closes without asking.
        If e.CloseReason <> System.Windows.Forms.CloseReason.UserClosing OrElse _closeApproved Then Return
        If (_dirty OrElse _notesDirty) AndAlso DialogResult <> System.Windows.Forms.DialogResult.OK Then
            If ConfirmDiscard() Then
                _closeApproved = True
                Return
            End If
            e.Cancel = True
        End If
    End Sub

    Private Sub ConfirmDeleteFocusedRow()
        Dim row As System.Data.DataRow = GridViewOperations.GetFocusedDataRow()
        If row Is Nothing Then Return
        ' Nothing is removed unless the user answers Yes.
        If XtraMessageBox.Show(Me, "حذف المصنعية المحددة من هذه المجموعة؟", "المصنعيات",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Dim operation As VelratoMarbleOperationDraft = OperationForRow(row)
        If operation IsNot Nothing Then _draft.Operations.Remove(operation)
        row.Delete()
        ' AcceptChanges removes the deleted row from the table at once, so row positions match the
        ' draft list again. The trailing row and the edge display are then restored.
        _rows.AcceptChanges()
        _dirty = True
        EnsureTrailingRow()
        LoadFocusedRowEdges()
        UpdateStatus()
    End Sub

    '   إبقاء Enter ضمن العناصر المسموحة، لمنع التقاط DevExpress له كقبول النموذج
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean
        '   بعد التخلص من النموذج تُترك المفاتيح للأساس دون لمس العناصر
        If Not Disposing AndAlso Not IsDisposed Then
            ' Handled keys return True so the base class and grid never see them. Every other key
            ' falls through to MyBase.
            Select Case keyData
                Case System.Windows.Forms.Keys.Enter
                    If HandleEnterKey() Then Return True
                Case System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Down
                    ' Moves between lines only with more than one line and no popup open, so an
                    ' open list keeps its arrow keys.
                    If _lines.Count > 1 AndAlso Not ServicePopupOpen() AndAlso Not CutTechnician.IsPopupOpen Then MoveLine(1) : Return True
                Case System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Up
                    If _lines.Count > 1 AndAlso Not ServicePopupOpen() AndAlso Not CutTechnician.IsPopupOpen Then MoveLine(-1) : Return True
                Case System.Windows.Forms.Keys.Insert
                    If HasFocusIn(GridControlOperations) AndAlso Not ServicePopupOpen() Then AddOperationRow() : Return True
                ' Top-row and keypad digits 0–8 both map to 0–8. Keypad codes are numerically
                ' higher than the top-row codes, so the comparison picks the base; NumPad3 gives
                ' 3.
                Case System.Windows.Forms.Keys.D0 To System.Windows.Forms.Keys.D8,
                     System.Windows.Forms.Keys.NumPad0 To System.Windows.Forms.Keys.NumPad8
                    Dim digit As Integer = If(keyData >= System.Windows.Forms.Keys.NumPad0, CInt(keyData) - CInt(System.Windows.Forms.Keys.NumPad0),
                                              CInt(keyData) - CInt(System.Windows.Forms.Keys.D0))
                    If HandleEdgeDigit(digit) Then Return True
            End Select
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Walks up the parent chain from ActiveControl. It is true when box itself or any control
    ''' inside it has focus.
    ''' </summary>
    Private Function HasFocusIn(box As System.Windows.Forms.Control) As Boolean
        Dim control As System.Windows.Forms.Control = ActiveControl
        Do While control IsNot Nothing
            If control Is box Then Return True
            control = control.Parent
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Checks whatever popup editor is active in the operations grid, not only the service editor.
    ''' </summary>
    Private Function ServicePopupOpen() As Boolean
        Dim popup As DevExpress.XtraEditors.PopupBaseEdit = TryCast(GridViewOperations.ActiveEditor, DevExpress.XtraEditors.PopupBaseEdit)
        Return popup IsNot Nothing AndAlso popup.IsPopupOpen
    End Function

    ''' <summary>
    ''' Focus is a fallback for when Select did not take. All text is selected only in plain text
    ''' editors, not popup ones.
    ''' </summary>
    Private Sub GoToBox(box As System.Windows.Forms.Control)
        box.Select()
        If Not box.Focused Then box.Focus()
        Dim edit As DevExpress.XtraEditors.TextEdit = TryCast(box, DevExpress.XtraEditors.TextEdit)
        If edit IsNot Nothing AndAlso Not TypeOf box Is DevExpress.XtraEditors.PopupBaseEdit Then edit.SelectAll()
    End Sub

    ''' <summary>
    ''' The order matters: an open lookup and the confirm button keep Enter's default action, then
    ''' the lines grid, then the operations grid. The cut fields form a chain: technician, then
    ''' edges, then manual quantity, then the grid. Returning False passes Enter on to normal
    ''' processing.
    ''' </summary>
    Friend Function HandleEnterKey() As Boolean
        If _lookupOpen Then Return False
        '   نهاية المسار: مفتاح الحفظ نفسه
        If HasFocusIn(BtnConfirm) Then Return False
        If HasFocusIn(GridControlLines) Then Return HandleLinesEnter()
        If HasFocusIn(GridControlOperations) Then Return HandleGridEnter()
        '   فورم القطع: الفني قبل المقاس والملاحظات
        If HasFocusIn(CutTechnician) Then
            If CutTechnician.IsPopupOpen Then Return False
            ' Without a chosen worker, Enter opens the technician list instead of moving on.
            If SelectedCutWorker() <= 0 Then CutTechnician.ShowPopup() Else AfterCutTechnician()
            Return True
        End If
        If HasFocusIn(CutEdgesBox) Then AfterCutEdges() : Return True
        If HasFocusIn(CutManualQuantity) Then
            ' Moves into the grid only when CommitCutManual succeeds; Enter is consumed either
            ' way.
            If CommitCutManual() Then EnterGrid()
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' An open popup keeps Enter. A failed PostEditor keeps focus in the invalid editor. An empty
    ''' service cell moves to Confirm on the trailing row, or else to the next row's service. A
    ''' technician cell that still needs a choice reopens its list, and everything else goes to
    ''' GoNext.
    ''' </summary>
    Private Function HandleGridEnter() As Boolean
        Dim view As GridView = GridViewOperations
        If ServicePopupOpen() Then Return False
        If view.ActiveEditor IsNot Nothing AndAlso Not view.PostEditor() Then Return True
        Dim rowHandle As Integer = view.FocusedRowHandle
        Dim column As GridColumn = view.FocusedColumn
        Dim operation As VelratoMarbleOperationDraft = FocusedOperation()
        If rowHandle < 0 OrElse column Is Nothing OrElse operation Is Nothing Then
            EnterGrid()
            Return True
        End If
        If column Is colServiceName AndAlso operation.ServiceItemID <= 0 Then
            If IsTrailingEmptyRow(rowHandle) Then FocusConfirm() Else MoveToNextRowService(rowHandle)
            Return True
        End If
        If column Is colTechnicianName AndAlso NeedsTechnicianChoice(operation) Then
            FocusCell(rowHandle, colTechnicianName)
            Return True
        End If
        GoNext(rowHandle, column, operation)
        Return True
    End Function

    ''' <summary>
    ''' True only for the last data row, and only while it has no service.
    ''' </summary>
    Private Function IsTrailingEmptyRow(handle As Integer) As Boolean
        Dim operation As VelratoMarbleOperationDraft = OperationForRow(GridViewOperations.GetDataRow(handle))
        Return handle = GridViewOperations.DataRowCount - 1 AndAlso operation IsNot Nothing AndAlso operation.ServiceItemID <= 0
    End Function

#End Region

End Class
