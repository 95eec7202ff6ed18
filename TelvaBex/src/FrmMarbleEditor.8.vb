Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmMarbleEditor
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Per-line state"

    Private NotInheritable Class LineState
        Public ReadOnly Source As VelratoMarbleEditorLine
        Public ReadOnly Draft As VelratoMarbleGroupDraft
        Public Changed As Boolean
        Public ReadOnly Key As Integer
        Public Sub New(source As VelratoMarbleEditorLine, draft As VelratoMarbleGroupDraft, key As Integer)
            Me.Source = source
            Me.Draft = draft
            Me.Key = key
        End Sub
    End Class

    Private NotInheritable Class OperationSnapshot
        Public ServiceItemID As Long
        Public SalesUnit As SilaMarbleUnit
        Public TechnicianTreeID As Long
        Public WageUnit As SilaMarbleUnit
        Public WageKind As SilaMarbleRateKind
        Public WageRate As Decimal
    End Class

#End Region

#Region "Entry flow: service -> edges -> quantity -> price -> technician -> row"

    ' Whether the operation draws any edges: the service argument governs how
    ' edges are measured; the final technician's measurement matters when the
    ' technician is already chosen or is the only candidate (single-technician
    ' services are decided here without asking the user).
    Private Function UsesEdges(operation As VelratoMarbleOperationDraft) As Boolean
        If operation.SalesUnit = SilaMarbleUnit.LinearMeter Then Return True
        If operation.TechnicianTreeID > 0 Then
            Return operation.WageKind = SilaMarbleRateKind.FromInvoice AndAlso
                operation.WageUnit = SilaMarbleUnit.LinearMeter
        End If
        ' When no rate is eligible, Any returns False and the operation gets no Edges stop.
        Return EligibleRates(operation.ServiceItemID).Any(Function(x) x.WageKind = SilaMarbleRateKind.FromInvoice AndAlso
                                                               x.WageUnit = SilaMarbleUnit.LinearMeter)
    End Function

    Private Function NeedsTechnicianChoice(operation As VelratoMarbleOperationDraft) As Boolean
        ' With zero or one eligible rate there is no technician stop, so Return moves straight
        ' past that column.
        Return operation.ServiceItemID > 0 AndAlso operation.TechnicianTreeID <= 0 AndAlso
            EligibleRates(operation.ServiceItemID).Count > 1
    End Function

    ' Visible non-blank entry stops in flow order; Return advances to the next
    ' stop and past the last one crosses to the next row's first stop.
    Private Function EntryStops(operation As VelratoMarbleOperationDraft) As List(Of GridColumn)
        Dim stops As New List(Of GridColumn)
        If colServiceName.Visible Then stops.Add(colServiceName)
        If colEdges.Visible AndAlso UsesEdges(operation) Then stops.Add(colEdges)
        If colQuantity.Visible Then stops.Add(colQuantity)
        ' A read-only price column is not an entry stop.
        If colSellingPrice.Visible AndAlso Not colSellingPrice.OptionsColumn.ReadOnly Then stops.Add(colSellingPrice)
        If colTechnicianName.Visible AndAlso NeedsTechnicianChoice(operation) Then stops.Add(colTechnicianName)
        Return stops
    End Function

    Private Function NextStopColumn(operation As VelratoMarbleOperationDraft, current As GridColumn) As GridColumn
        Dim stops = EntryStops(operation)
        Dim index = stops.IndexOf(current)
        ' Past the last stop this returns Nothing, and GoNext then crosses to the next row.
        If index >= 0 Then Return If(index + 1 < stops.Count, stops(index + 1), Nothing)
        ' The current column is not a stop: the next stop after it in flow order.
        Dim order() As GridColumn = {colServiceName, colEdges, colQuantity, colSellingPrice, colTechnicianName}
        ' A column outside the flow order, such as the wage unit, has no next stop, so Return from
        ' it crosses to the next row.
        Dim start = Array.IndexOf(order, current)
        If start < 0 Then Return Nothing
        For candidate = start + 1 To order.Length - 1
            If stops.Contains(order(candidate)) Then Return order(candidate)
        Next
        Return Nothing
    End Function

    Private Sub GoNext(handle As Integer, column As GridColumn, operation As VelratoMarbleOperationDraft)
        Dim nextColumn = NextStopColumn(operation, column)
        If nextColumn IsNot Nothing Then
            FocusCell(handle, nextColumn, True)
            Return
        End If
        MoveToNextRowService(handle)
    End Sub

    ' Jump to the next row's first stop, or to the confirm button when there is
    ' no further row to enter.
    Private Sub MoveToNextRowService(handle As Integer)
        ' This runs before DataRowCount is read, so the count includes any row it adds.
        EnsureTrailingRow(False)
        Dim nextHandle = handle + 1
        If nextHandle < GridViewOperations.DataRowCount Then
            FocusCell(nextHandle, colServiceName, True)
        Else
            FocusConfirm()
        End If
    End Sub

    Private Sub FocusConfirm()
        ' Off-book keyboard path (a typed cell): close the pending edit before
        ' moving on, so its value is committed to the draft.
        If GridViewOperations.ActiveEditor IsNot Nothing Then GridViewOperations.CloseEditor()
        GoToBox(BtnConfirm)
    End Sub

    ' Entering the grid focuses the first operation that still lacks a service,
    ' else the next flow stop of the first operation.
    Private Sub EnterGrid()
        EnsureTrailingRow(False)
        With GridViewOperations
            ' Rows whose operation cannot be resolved are skipped here.
            For visible As Integer = 0 To .DataRowCount - 1
                Dim operation = OperationForRow(.GetDataRow(visible))
                If operation IsNot Nothing AndAlso operation.ServiceItemID <= 0 Then
                    FocusCell(visible, colServiceName, True)
                    Return
                End If
            Next
            If .DataRowCount > 0 Then
                Dim operation = OperationForRow(.GetDataRow(0))
                ' With no operation, or no stop after the service, focus falls back to the service
                ' column.
                Dim nextColumn = If(operation Is Nothing, Nothing, NextStopColumn(operation, colServiceName))
                FocusCell(0, If(nextColumn, colServiceName), True)
            End If
        End With
    End Sub

    ' After the current cell's value is committed and its editor has closed:
    ' a later stop that still needs input opens its editor for typing; a blank
    ' service stays on the service stop because no later stop can be used yet.
    Private Sub AdvanceFromFocusedCell()
        With GridViewOperations
            Dim handle = .FocusedRowHandle
            Dim column = .FocusedColumn
            Dim operation = FocusedOperation()
            ' A negative handle is not a data row, so nothing advances.
            If handle < 0 OrElse column Is Nothing OrElse operation Is Nothing Then Return
            ' A blank service stays in the service editor because the operation
            ' cannot contribute a row value yet. Ordinary cells, including
            ' Edges, move directly when their value has been initialized.
            If column Is colServiceName AndAlso operation.ServiceItemID <= 0 Then Return
            ' A blank selected technician stays in that compact editor.
            If column Is colTechnicianName AndAlso operation.TechnicianTreeID <= 0 Then Return
            GoNext(handle, column, operation)
        End With
    End Sub

    Private Sub LookupClosed(sender As Object, e As ClosedEventArgs)
        ' Only a normal pick moves on; a cancelled or dismissed popup leaves focus where it is.
        ' The move is queued with BeginInvoke so it runs after the popup has finished closing.
        If _binding OrElse e.CloseMode <> PopupCloseMode.Normal OrElse Not IsHandleCreated Then Return
        BeginInvoke(New MethodInvoker(AddressOf AfterLookupPick))
    End Sub

    Private Sub AfterLookupPick()
        ' The queued call can run after the form has closed.
        If IsDisposed OrElse Disposing Then Return
        With GridViewOperations
            ' Commit the pick into the draft; if the commit fails the user
            ' stays inside the cell for a fix.
            If .ActiveEditor Is Nothing OrElse .PostEditor() Then AdvanceFromFocusedCell()
        End With
    End Sub

    ' Digit keys pick edges in the cut box or on a focused Edges cell.
    Friend Function HandleEdgeDigit(digit As Integer) As Boolean
        ' The digit indexes EdgeDigitTags, so that array needs an entry for each digit from 0 to
        ' 8.
        If digit < 0 OrElse digit > 8 Then Return False
        If HasFocusIn(CutEdgesBox) AndAlso CutEdgesBox.Visible Then
            SetCutEdges(CType(EdgeDigitTags(digit), SilaMarbleEdges))
            Return True
        End If
        ' On an Edges operation cell the grid itself edits the cell through the
        ' embedded drawing (committed when focus leaves the cell); any other
        ' grid focus leaves the digit untouched.
        If HasFocusIn(GridControlOperations) AndAlso GridViewOperations.ActiveEditor Is Nothing AndAlso
           GridViewOperations.FocusedColumn Is colEdges AndAlso FocusedOperation() IsNot Nothing Then
            EdgeDrawing.SelectedEdges = CType(EdgeDigitTags(digit), SilaMarbleEdges)
            Return True
        End If
        Return False
    End Function

#End Region

#Region "Load and status"

    Friend Sub FocusStart()
        ' Only a material line without an expected version starts at the line length.
        If _draft.MaterialLineID.HasValue AndAlso Not _draft.ExpectedVersion.HasValue Then
            ' A material line without a saved version starts at the line
            ' length; otherwise entry starts in the operations flow.
            FocusLineCell(colLineLength, True)
        Else
            EnterGrid()
        End If
    End Sub

    ' Opening moves focus to the first entry point after the editor pops up
    ' fully: upfront line length on a fresh group, else the first operation
    ' in flow.
    Private Sub FrmMarbleEditor_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ApplyLinesHeight()
        FocusStart()
        ' DevExpress form layout can land after Shown. If the form is still
        ' visible when the queue drains, assert the same entry point once.
        If Not IsHandleCreated Then Return
        ' The second FocusStart is skipped if the form was closed or hidden before the queue
        ' drained.
        BeginInvoke(New MethodInvoker(
            Sub()
                If IsDisposed OrElse Not Visible Then Return
                FocusStart()
            End Sub))
    End Sub

    Private Sub EditorKeyDown(sender As Object, e As KeyEventArgs)
        GridKeyNavigation(e)
    End Sub

    Private Sub GridKeyDown(sender As Object, e As KeyEventArgs) Handles GridViewOperations.KeyDown
        GridKeyNavigation(e)
    End Sub

    ' Return runs the entry flow; Delete asks to remove the focused operation
    ' when no editor is open.
    Private Sub GridKeyNavigation(e As KeyEventArgs)
        ' While a lookup popup is open its keys belong to the popup. Modified keys are left to
        ' FormKeys, which handles Ctrl+Return.
        If _lookupOpen OrElse e.Modifiers <> Keys.None Then Return
        If e.KeyCode = Keys.Return Then
            If HandleEnterKey() Then
                e.Handled = True
                e.SuppressKeyPress = True
            End If
        ElseIf e.KeyCode = Keys.Delete AndAlso GridViewOperations.ActiveEditor Is Nothing AndAlso GridViewOperations.DataRowCount > 0 Then
            e.Handled = True
            e.SuppressKeyPress = True
            ConfirmDeleteFocusedRow()
        End If
    End Sub

#End Region

#Region "Confirm and validation"

    Private Sub ConfirmDraft(sender As Object, e As EventArgs) Handles BtnConfirm.Click
        ' Commit any pending grid edit, then the silent cut box, then line edits
        ' before revalidating and applying lines.
        If GridViewOperations.IsEditing Then
            ' If the pending value cannot be posted, confirming stops and the editor stays open
            ' for a fix.
            If Not GridViewOperations.PostEditor() Then Return
            GridViewOperations.CloseEditor()
        End If
        ' Commit the focused row so the draft reflects the latest UI at once.
        GridViewOperations.UpdateCurrentRow()
        If Not CommitCutManual() Then Return
        ' The cut box is applied to the checked lines only when it was touched, so an untouched
        ' box never overwrites their values.
        If _cutTouched Then ApplyCutToCheckedLines()
        If GridViewLines.IsEditing Then
            If Not GridViewLines.PostEditor() Then Return
            GridViewLines.CloseEditor()
        End If

        ' A changed price-view grant makes the draft stale; it must not be
        ' applied.
        If _showSalePrices <> SilaMarbleRuntime.CanViewSalePrices() Then
            XtraMessageBox.Show(Me, "تغيرت صلاحية عرض الأسعار؛ أعد فتح تفاصيل الرخام.",
                                "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            DialogResult = DialogResult.Cancel
            Return
        End If
        ' A scope change only blocks confirming, with the window left open; a changed price-view
        ' grant above also cancels the dialog.
        If _scope <> VelratoWorkspaceAuthorizationService.CurrentScopeIdentity() Then
            XtraMessageBox.Show(Me,
                "تغيّرت الشركة أو صلاحيات الجلسة. أغلق النافذة وافتح تفاصيل الرخام من الفاتورة الحالية.",
                "تفاصيل الرخام", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' The current line is remembered because validation switches the editor through every
        ' other line; it is switched back afterwards, and the dialog closes only if that last
        ' switch succeeds.
        Dim current = _current
        ' This loops over a copy of the list, so any change SwitchLine makes to _lines does not
        ' disturb the loop.
        For Each line In _lines.ToList
            ' The line the editor was opened on is always validated, even when unchanged; other
            ' lines are validated only once Changed is set.
            If Not (line.Changed OrElse line Is _opened) Then Continue For
            ' The loop stops at the first line that fails, leaving that line in the editor with
            ' its failure shown.
            If Not SwitchLine(line) OrElse Not ValidateCurrentLine() Then Return
        Next
        If SwitchLine(current) Then
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

    Private Function ValidateCurrentLine() As Boolean
        If Not ReadDimensions(True) Then Return False
        Dim draft = ResultDraft
        ' A material line may have no operations; any other group needs at least one.
        If Not _draft.MaterialLineID.HasValue AndAlso draft.Operations.Count = 0 Then
            ShowValidationFailure("أضف مصنعية واحدة على الأقل.")
            Return False
        End If
        ' When the group comes from a direct service line, one operation must carry that invoice
        ' line's ID.
        If _draft.DirectServiceLineID.HasValue AndAlso
           Not draft.Operations.Any(Function(x) x.InvoiceLineID = _draft.DirectServiceLineID.Value) Then
            ShowValidationFailure("سطر المصنعية المباشر غير مرتبط؛ أدخل المصنعية في سطره.")
            Return False
        End If
        If CutManualRequired() Then
            StatusLabel.Text = "اكتب كمية القص بنفسك لأن هذا السطر بلا مقاسات."
            GoToBox(Me.CutManualQuantity)
            Return False
        End If
        ' A line with no identified dimensions prices its rows from an
        ' operator-entered quantity.
        Dim manualLine = _draft.KeepsLineQuantity AndAlso _draft.LengthCm = 0D AndAlso _draft.WidthCm = 0D
        For Each operation In draft.Operations
            With operation
                ' A visible row is a final operation draft. Its entry stops
                ' cannot be completed later from a hidden screen field.
                Dim technicians = EligibleRates(.ServiceItemID)
                ' The technician must be set and still eligible for the service. A saved
                ' technician that has since been disabled is still accepted.
                If .TechnicianTreeID <= 0 OrElse
                   (Not technicians.Any(Function(x) x.TechnicianTreeID = operation.TechnicianTreeID) AndAlso
                    Not IsDisabledSavedTechnician(operation)) Then
                    FocusValidationFailure("اختر فنيًا مفعّلًا لهذه المصنعية.",
                                           .OperationID, colTechnicianName)
                    Return False
                End If
                ' A zero price passes; only a negative price or a non-positive sales quantity
                ' fails.
                If SafeQuantity(.SalesUnit, .Edges, .ManualSalesQuantity) <= 0D OrElse .SellingPrice < 0D Then
                    FocusValidationFailure(If(manualLine,
                        "أدخل كمية المصنعية بنفسك لأن هذا السطر بلا مقاسات، والسعر لا يكون سالبًا.",
                        "كمية المصنعية يجب أن تكون موجبة، والسعر لا يكون سالبًا. اختر الحواف أو أدخل كمية يدوية."),
                                           .OperationID, colQuantity)
                    Return False
                End If
                ' A per-unit wage needs a positive quantity in the wage unit:
                ' the invoice quantity is usable directly only when the sale
                ' and wage units match.
                If .WageKind = SilaMarbleRateKind.FromInvoice AndAlso .WageRate > 0D AndAlso
                   SafeQuantity(.WageUnit, .Edges, .ManualWageQuantity) <= 0D Then
                    ' A zero wage rate skips this check, so the wage quantity only matters when
                    ' there is a wage to pay.
                    FocusValidationFailure(If(manualLine,
                        "هذا السطر بلا مقاسات: اختر وحدة أجر الفني نفس وحدة المصنعية ليأخذ الأجر الكمية المكتوبة.",
                        "حدد الحواف أو المقاسات اللازمة لوحدة أجر الفني. كمية الفاتورة تُستخدم مباشرة عندما تتطابق الوحدتان."),
                                           .OperationID, colWageUnit)
                    Return False
                End If
            End With
        Next
        ' Manual lines price rows from entered quantities, so their dimensions
        ' are not validated.
        If manualLine Then Return True
        Try
            VelratoMarbleMath.ValidateGroupDimensions(draft)
        Catch ex As ArgumentException
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                                                       ex, "FrmMarbleEditor.ConfirmDraft", Me, ex.Message,
                                                       MessageBoxIcon.Information, "")
            Return False
        End Try
        Return True
    End Function

    Private Sub ShowValidationFailure(message As String)
        StatusLabel.Text = message
        XtraMessageBox.Show(Me, message, "المصنعيات", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub FocusValidationFailure(message As String, operationID As Guid, column As GridColumn)
        StatusLabel.Text = message
        ' If the operation row is not found, only the message is shown. A hidden column leaves the
        ' focused column unchanged.
        Dim handle = GridViewOperations.LocateByValue("OperationID", operationID)
        If handle >= 0 Then
            GridViewOperations.FocusedRowHandle = handle
            If column.Visible Then GridViewOperations.FocusedColumn = column
        End If
        XtraMessageBox.Show(Me, message, "المصنعيات", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub FormKeys(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If _lookupOpen Then Return
        ' Escape closes only when VelratoEscClose allows it for this form.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            RequestCancel()
            Return
        End If
        ' e.Control is also true when Shift or Alt is held with Ctrl, so Ctrl+Shift+Return
        ' confirms too. This is checked before plain Return.
        If e.Control AndAlso e.KeyCode = Keys.Return Then
            ConfirmDraft(sender, EventArgs.Empty)
            e.Handled = True
            Return
        End If
        ' Plain Return is consumed only when HandleEnterKey reports it handled the key; otherwise
        ' the key passes on.
        If e.KeyCode = Keys.Return AndAlso e.Modifiers = Keys.None AndAlso HandleEnterKey() Then
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

#End Region

End Class
