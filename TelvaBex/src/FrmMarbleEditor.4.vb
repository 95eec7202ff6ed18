' Sizes the lines group box, keeps the lines grid's focused row in step with the current line,
' switches between lines, and copies a wage operation row to the lines the user has selected.
' Several methods use a row handle directly as an index into _lines, so they rely on the grid rows
' and _lines sharing one order. The _binding flag marks grid changes made by code, so the change
' and focus handlers ignore them. The _switching flag stops SwitchLine from running inside itself.
' A cell edit first passes LinesValidatingEditor, which accepts plain numbers or arithmetic text,
' and then LinesCellValueChanged writes the value into the line's draft.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Partial Public Class FrmMarbleEditor
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Fields"

#End Region

#Region "Designer"

#End Region

#Region "Lines Layout"
    ''' <summary>
    ''' يثبت عدد الصفوف الظاهرة للبنود ليظل قابلاً للتعديل
    ''' ولا يوسع جدول البنود حتى يختفي جدول المصنعيات.
    ''' </summary>
    Private Sub ApplyLinesHeight()
        ' Columns whose field name starts with "DX$" get a blank caption and a selection tooltip;
        ' this runs on every call and writes the same values each time.
        For Each col As GridColumn In GridViewLines.Columns
            If col.FieldName.StartsWith("DX$", StringComparison.Ordinal) Then
                col.Caption = " "
                col.ToolTip = "تحديد البنود لإضافة المصنعية إليها معًا"
            End If
        Next
        ' صفحة البنود تعرض من ٢ إلى ٨ بنود حسب الورقة
        ' ولا تتحول إلى جدول عملاق يغيب معه جدول المصنعيات.
        Dim vRows As Integer = Math.Min(8, Math.Max(2, _lines.Count))
        ' The visible row count is clamped to 2..8: 1 line gives 2, 5 lines give 5, 12 lines give
        ' 8. The first height estimate adds fixed pixel margins to the header height and vRows
        ' times the configured row height.
        GroupLines.Height = 38 + GridViewLines.ColumnPanelRowHeight +
                            vRows * GridViewLines.RowHeight + 6

        ' محاولة لقياس ارتفاع السطر فعليًا بعد الرسم، وفي غياب رسم
        ' موثوق يُستعمل الحد الأدنى المحسوب من شكل السطر في الشاشة.
        Dim vRowHeight As Integer = Math.Max(GridViewLines.RowHeight, 24)
        ' ForceInitialize and LayoutChanged bring the view info up to date with the current rows;
        ' if RowsInfo is still empty, the estimate stands. Only the three listed exception types
        ' are swallowed, and any other exception propagates.
        Try
            GridControlLines.ForceInitialize()
            GridViewLines.LayoutChanged()
            Dim vInfo As GridViewInfo = TryCast(GridViewLines.GetViewInfo(), GridViewInfo)
            Dim vMeasuredRowHeight As Integer
            If vInfo IsNot Nothing AndAlso vInfo.RowsInfo.Count > 0 Then
                vMeasuredRowHeight = Math.Max(GridViewLines.RowHeight,
                                              vInfo.RowsInfo(0).Bounds.Height)
                ' The measured height, never below the configured RowHeight, becomes the step used
                ' when trimming rows below.
                vRowHeight = Math.Max(vMeasuredRowHeight, 1)
                Dim vGridHeight As Integer = vInfo.ColumnRowHeight + vRows * vMeasuredRowHeight + 4
                ' When the grid's client area is shorter than the header plus vRows measured rows
                ' plus a margin, the group grows by the shortfall; this step never shrinks it.
                Dim vMissingHeight As Integer = vGridHeight - GridControlLines.ClientSize.Height
                If vMissingHeight > 0 Then GroupLines.Height += vMissingHeight
            End If
        Catch ex As Exception When TypeOf ex Is InvalidOperationException _
                       OrElse TypeOf ex Is ArgumentException _
                       OrElse TypeOf ex Is NullReferenceException
        End Try

        ' لا نسمح بتجاوز الحد: ننقص الصفوف الظاهرة بحيث لا تقل عن صفين.
        Dim vCap As Integer = LinesHeightCap()
        ' Trimming removes whole rows. For example, with height 500, cap 360 and row height 24,
        ' Ceiling(140/24) gives 6, limited to vRows-2; with vRows 8 that removes 144 pixels,
        ' leaving 356. Because two rows are always kept, the result can still be above the cap.
        If vRows > 2 AndAlso GroupLines.Height > vCap Then
            Dim vRemove As Integer = Math.Min(vRows - 2,
                     CInt(Math.Ceiling((GroupLines.Height - vCap) /
                       CDbl(vRowHeight))))
            GroupLines.Height -= vRemove * vRowHeight
        End If
    End Sub

    ''' <summary>
    ''' الحد الأقصى لارتفاع صفحة البنود: لا تطغى علی جدول المصنعيات
    ''' ولا علی نهايته السفلی؛ أي إطار نافذة الورقة.
    ''' </summary>
    Private Function LinesHeightCap() As Integer
        Dim vClient As Integer = ClientSize.Height
        ' A zero or negative client height means no cap.
        If vClient <= 0 Then Return Integer.MaxValue
        Dim vDockedHeight As Integer = 0
        ' The sum covers controls docked top or bottom, other than the two group boxes. For
        ' example, a client height of 700 with 100 docked gives (700-100)*0.6 = 360.
        For Each vControl As Control In Controls
            If vControl Is GroupLines OrElse vControl Is GroupOperations Then Continue For
            If vControl.Dock = DockStyle.Top OrElse vControl.Dock = DockStyle.Bottom Then
                vDockedHeight += vControl.Height
            End If
        Next
        ' صفحة البنود لا تتجاوز ٦٠٪ من المنطقة المتاحة، والباقي للمصنعيات.
        Return CInt((vClient - vDockedHeight) * 0.6)
    End Function

    Private Sub EditorResized(sender As Object, e As EventArgs) _
        Handles Me.Resize
        ' Skips the work when there are no lines, a recalculation is already queued, the form
        ' handle is not yet created (BeginInvoke needs it), or the form is minimized.
        If _lines.Count = 0 OrElse _heightPending OrElse Not IsHandleCreated _
          OrElse WindowState = FormWindowState.Minimized Then Return
        _heightPending = True
        ' BeginInvoke runs the sizing after the current resize message finishes, and
        ' _heightPending folds a burst of Resize events into one call. The flag is cleared before
        ' the dispose check, so later resizes can queue again.
        BeginInvoke(New MethodInvoker(Sub()
                                          _heightPending = False
                                          If Not IsDisposed AndAlso Not Disposing Then
                                              ApplyLinesHeight()
                                          End If
                                      End Sub))
    End Sub
#End Region

#Region "Lines"

    ''' <summary>
    ''' Searches _lineRows row by row, comparing LineKey with the line's Key. Returns Nothing when
    ''' either is missing or no row matches.
    ''' </summary>
    Private Function LineRowOf(ByVal line As LineState) As DataRow
        If _lineRows Is Nothing OrElse line Is Nothing Then Return Nothing
        Return _lineRows.Rows.Cast(Of DataRow)().
               FirstOrDefault(Function(x) Convert.ToInt32(x("LineKey"), Globalization.CultureInfo.InvariantCulture) = line.Key)
    End Function

    ''' <summary>
    ''' Rewrites the grid row from the line state with _binding set, so LinesCellValueChanged
    ''' ignores these writes. The previous flag value is restored rather than False, so a caller
    ''' that had already set it keeps it.
    ''' </summary>
    Private Sub RefreshLineRowOf(ByVal line As LineState)
        Dim vRow As DataRow = LineRowOf(line)
        If vRow Is Nothing Then Return
        Dim vOldBinding As Boolean = _binding
        _binding = True
        Try
            FillLineRow(vRow, line)
        Finally
            _binding = vOldBinding
        End Try
    End Sub

    Private Sub RefreshCurrentLineRow()
        RefreshLineRowOf(_current)
    End Sub

    ''' <summary>
    ''' Negative handles, which are not data rows, give Nothing; otherwise the row's LineKey is
    ''' matched against the keys in _lines.
    ''' </summary>
    Private Function LineForHandle(ByVal handle As Integer) As LineState
        If handle < 0 OrElse GridViewLines Is Nothing Then Return Nothing
        Dim vRow As DataRow = GridViewLines.GetDataRow(handle)
        If vRow Is Nothing Then Return Nothing
        Dim vKey As Integer = Convert.ToInt32(vRow("LineKey"),
                            Globalization.CultureInfo.InvariantCulture)
        Return _lines.FirstOrDefault(Function(x) x.Key = vKey)
    End Function

    ''' <summary>بعد أي تغيير برمجي في بنود الجدول نعيد التأشير إلى البند الحالي.</summary>
    Private Sub SyncLinesFocus()
        ' Assumes the row at index idx shows _current. The focus change runs under _binding so
        ' LinesFocusedRowChanged does not start a switch, and Invalidate repaints so LinesRowStyle
        ' moves the tint.
        If GridViewLines Is Nothing OrElse _current Is Nothing _
           OrElse GridViewLines.DataRowCount = 0 Then Return
        Dim idx As Integer = _lines.IndexOf(_current)
        If idx < 0 OrElse idx >= GridViewLines.DataRowCount Then Return
        Dim old As Boolean = _binding
        _binding = True
        Try
            If GridViewLines.FocusedRowHandle <> idx Then GridViewLines.FocusedRowHandle = idx
        Finally
            _binding = old
        End Try
        GridControlLines.Invalidate()
    End Sub

    Private Sub LinesRowStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) _
        Handles GridViewLines.RowStyle
        ' Tints only the row whose handle equals _current's index in _lines, so the tint follows
        ' _current and not the grid's focus.
        If _current Is Nothing OrElse e.RowHandle < 0 OrElse e.RowHandle <> _lines.IndexOf(_current) Then Return
        e.Appearance.BackColor = CurrentLineTint
        e.Appearance.Options.UseBackColor = True
    End Sub

    Private Sub LinesFocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) _
        Handles GridViewLines.FocusedRowChanged
        ' Focus changes made by code or during a switch are ignored. If the switch is refused,
        ' focus is moved back to the current line's row.
        If _binding OrElse _switching Then Return
        Dim target As LineState = LineForHandle(e.FocusedRowHandle)
        If target Is Nothing OrElse target Is _current Then Return
        If Not SwitchLine(target) Then SyncLinesFocus()
    End Sub

    ''' <summary>
    ''' Returns True when the target is or becomes current. Returns False for Nothing, when a switch
    ''' is already running, or when pending edits cannot be saved. The order matters: open editors
    ''' are posted first, then the outgoing line's focused operation row is auto-copied and its cut
    ''' committed and stored, and only then are _current and _draft replaced and the rows, cut and
    ''' geometry rebuilt for the new line.
    ''' </summary>
    Private Function SwitchLine(ByVal target As LineState) As Boolean
        If target Is Nothing Then Return False
        If target Is _current Then Return True
        If _switching Then Return False
        _switching = True
        Try
            ' A value that fails to post aborts before any state changes; Finally still clears
            ' _switching.
            If GridViewOperations.ActiveEditor IsNot Nothing Then
                If Not GridViewOperations.PostEditor() Then Return False
                GridViewOperations.CloseEditor()
            End If
            If GridViewLines.ActiveEditor IsNot Nothing Then
                If Not GridViewLines.PostEditor() Then Return False
                GridViewLines.CloseEditor()
            End If
            ' لو صف المصنعية الحالي اتعدّل، انسخه للبنود المحددة
            ' قبل تغيير البند الحالي.
            ApplyLeftRowToCheckedLines(GridViewOperations.FocusedRowHandle)
            If Not CommitCutManual() Then
                Return False
            End If
            ' Cut edits are copied to the selected lines only if they were touched, and are saved
            ' to the outgoing line before _current changes.
            If _cutTouched Then ApplyCutToCheckedLines()
            StoreCurrentCut()
            ' Per-line state is reset for the new line: the cut target flag and apply note are
            ' cleared, and the trailing blank operation row is ensured before the rows refresh.
            _cutTargeted = False
            _current = target
            _draft = target.Draft
            _applyNote = ""
            EnsureTrailingRow(False)
            RefreshOperationRows()
            ApplyCutForCurrentLine()
            RefreshGeometry()
            SyncLinesFocus()
            Return True
        Finally
            _switching = False
        End Try
    End Function

    ''' <summary>
    ''' Moves by delta in _lines order; a target out of range does nothing, and FocusStart runs only
    ''' when the switch succeeds.
    ''' </summary>
    Private Sub MoveLine(ByVal delta As Integer)
        Dim idx As Integer = _lines.IndexOf(_current) + delta
        If idx < 0 OrElse idx >= _lines.Count Then Return
        If SwitchLine(_lines(idx)) Then FocusStart()
    End Sub

    ''' <summary>
    ''' Matches on the source LineID; returns False when no line matches or the switch is refused.
    ''' </summary>
    Friend Function SelectLine(ByVal lineID As Long) As Boolean
        Dim line As LineState = _lines.FirstOrDefault(Function(x) x.Source.LineID = lineID)
        Return line IsNot Nothing AndAlso SwitchLine(line)
    End Function

    ''' <summary>
    ''' The grid's row selection serves as the check mark, with the index in _lines used as the row
    ''' handle. Unknown IDs, or indexes past the grid's data rows, are ignored.
    ''' </summary>
    Friend Sub CheckLine(ByVal lineID As Long, ByVal isChecked As Boolean)
        Dim idx As Integer = _lines.FindIndex(Function(x) x.Source.LineID = lineID)
        If idx < 0 OrElse idx >= GridViewLines.DataRowCount Then Return
        If isChecked Then
            GridViewLines.SelectRow(idx)
        Else
            GridViewLines.UnselectRow(idx)
        End If
    End Sub

    ''' <summary>
    ''' Built from the grid's selected rows, skipping non-data handles and duplicates. It can
    ''' include _current, and callers exclude it themselves.
    ''' </summary>
    Private Function CheckedLines() As List(Of LineState)
        Dim vList As New List(Of LineState)()
        Dim vSelection As Integer() = GridViewLines.GetSelectedRows()
        For Each handle As Integer In vSelection
            Dim vLine As LineState = LineForHandle(handle)
            If vLine IsNot Nothing AndAlso Not vList.Contains(vLine) Then vList.Add(vLine)
        Next
        Return vList
    End Function

#End Region

#Region "Apply To Marked Lines"

    ''' <summary>
    ''' A row is complete when a service item is chosen and, if UsesEdges holds for it, an edge
    ''' value other than None is set.
    ''' </summary>
    Private Function IsRowComplete(ByVal operation As VelratoMarbleOperationDraft) As Boolean
        Return operation.ServiceItemID > 0 AndAlso
               (Not UsesEdges(operation) OrElse operation.Edges <> SilaMarbleEdges.None)
    End Function

    ''' <summary>
    ''' النسخ التلقائي من صف المصنعية الحالي إلى البنود المعلّمة
    ''' بعد تعديله واكتماله، مرة واحدة لكل عملية.
    ''' </summary>
    Private Sub ApplyLeftRowToCheckedLines(ByVal handle As Integer)
        ' Runs only when all of these hold: there are at least two lines; the operation was edited
        ' (_touched) and not copied before (_applied); the operation is complete; and at least two
        ' lines are selected. The ID enters _applied before copying, so it is tried once even if
        ' no line receives it. The note changes only when something was copied.
        If handle < 0 OrElse GridViewOperations Is Nothing OrElse _lines.Count < 2 Then Return
        Dim vOperation As VelratoMarbleOperationDraft =
            OperationForRow(GridViewOperations.GetDataRow(handle))
        If vOperation Is Nothing OrElse Not _touched.Contains(vOperation.OperationID) _
        OrElse _applied.Contains(vOperation.OperationID) OrElse
           Not IsRowComplete(vOperation) OrElse CheckedLines().Count < 2 Then Return
        _applied.Add(vOperation.OperationID)
        Dim vCopied As Integer = CopyOperationToCheckedLines(vOperation)
        If vCopied <= 0 Then Return
        _applyNote = AppliedText(vCopied)
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' A count of 1 gives the singular text; 3 gives the plural text with the digit 3 in invariant
    ''' format.
    ''' </summary>
    Private Shared Function AppliedText(ByVal count As Integer) As String
        If count = 1 Then Return "أُضيفت إلى بند واحد"
        Return "أُضيفت إلى " & count.ToString(Globalization.CultureInfo.InvariantCulture) & " بنود"
    End Function

    ''' <summary>
    ''' ينسخ المصنعية إلى البنود المحددة عدا البند الحالي، ويتخطى البنود التي تحتويها بالفعل.
    ''' يرجع عدد البنود التي أُضيفت إليها.
    ''' </summary>
    Private Function CopyOperationToCheckedLines(ByVal source As VelratoMarbleOperationDraft) As Integer
        ' An operation without a service item is never copied. Skipped targets are the current
        ' line, lines whose draft has a DirectServiceLineID, and lines that already hold the same
        ' ServiceItemID.
        If source Is Nothing OrElse source.ServiceItemID <= 0 Then Return 0
        Dim vCopied As Integer = 0
        For Each vLine In CheckedLines()
            If vLine Is _current Then Continue For
            Dim vTarget As VelratoMarbleGroupDraft = vLine.Draft

            If vTarget.DirectServiceLineID.HasValue OrElse vTarget.Operations.Any(
               Function(x) x.ServiceItemID = source.ServiceItemID) Then Continue For
            ' The copy gets InvoiceLineID 0 and the source's service, price, edge and wage
            ' settings. Both manual quantities are dropped when the target has positive length and
            ' width. Otherwise the manual wage quantity is copied only if the source has a manual
            ' sales quantity.
            Dim vCopy As New VelratoMarbleOperationDraft With {
                .InvoiceLineID = 0,
                .ServiceItemID = source.ServiceItemID,
                .ServiceName = source.ServiceName,
                .SalesUnit = source.SalesUnit,
                .Edges = source.Edges,
                .ManualSalesQuantity =
                    If(vTarget.LengthCm > 0 AndAlso vTarget.WidthCm > 0,
                       CType(Nothing, Decimal?), source.ManualSalesQuantity),
                .SellingPrice = source.SellingPrice,
                .TechnicianTreeID = source.TechnicianTreeID,
                .TechnicianName = source.TechnicianName,
                .WageUnit = source.WageUnit,
                .WageKind = source.WageKind,
                .WageRate = source.WageRate,
                .Category = source.Category,
                .ManualWageQuantity =
                    If(vTarget.LengthCm > 0 AndAlso vTarget.WidthCm > 0,
                       CType(Nothing, Decimal?),
                       If(source.ManualSalesQuantity Is Nothing,
                          CType(Nothing, Decimal?), source.ManualWageQuantity))
            }
            ' For targets that keep the line quantity, the wage quantity mirrors the sales
            ' quantity when the two units match; otherwise it is cleared.
            If vTarget.KeepsLineQuantity Then
                vCopy.ManualWageQuantity =
                    If(vCopy.ManualSalesQuantity Is Nothing OrElse vCopy.WageUnit <> vCopy.SalesUnit,
                       CType(Nothing, Decimal?), vCopy.ManualSalesQuantity)
            End If
            Dim vOperations As List(Of VelratoMarbleOperationDraft) = vTarget.Operations
            ' A last row without a service item is the blank entry row, so the copy goes in before
            ' it and that row stays last.
            If vOperations.Count > 0 AndAlso vOperations(vOperations.Count - 1).ServiceItemID <= 0 Then
                vOperations.Insert(vOperations.Count - 1, vCopy)
            Else
                vOperations.Add(vCopy)
            End If
            ' Each target is marked changed, the form is marked dirty, and the target's grid row
            ' is rewritten. For example, 3 selected lines, one current and one already holding the
            ' service, return 1.
            vLine.Changed = True
            _dirtyFlag = True
            RefreshLineRowOf(vLine)
            vCopied += 1
        Next
        Return vCopied
    End Function

    Private Sub ApplyFocusedRowClick(ByVal sender As Object, ByVal e As EventArgs) _
        Handles BtnApplyToLines.Click
        ApplyFocusedRowToCheckedLines()
    End Sub

    ''' <summary>زر طبّق لصف المصنعية الحالي حتى لو كان قيد الكتابة.</summary>
    Friend Sub ApplyFocusedRowToCheckedLines()
        ' An editor value that fails to post stops the button with no note. When the cut panel is
        ' active and either edited or focused, the button applies the cut instead of the operation
        ' row.
        If GridViewOperations.ActiveEditor IsNot Nothing AndAlso
           Not GridViewOperations.PostEditor() Then Return
        ' لو التقطيع نشط ومعدَّل أو عليه التركيز، يُطبَّق التقطيع على المحددين.
        If _cutActive AndAlso (_cutTouched OrElse PanelCutWage.ContainsFocus) Then
            ApplyCutFromButton()
            Return
        End If
        Dim operation = FocusedOperation()
        If operation Is Nothing OrElse operation.ServiceItemID <= 0 Then
            _applyNote = "اختر صف مصنعية أولًا"
        ElseIf CheckedLines().Where(Function(x) x IsNot _current).Count() = 0 Then
            _applyNote = "حدّد البنود التي تريد التطبيق عليها"
        Else
            ' The ID enters _applied so the automatic copy during a line switch will not repeat
            ' it. A result of zero means every selected target was skipped.
            _applied.Add(operation.OperationID)
            Dim copied As Integer = CopyOperationToCheckedLines(operation)
            _applyNote = If(copied = 0, "المصنعية موجودة في البنود المحددة", AppliedText(copied))
        End If
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' DBNull reads as 0; any other value is converted with the invariant culture.
    ''' </summary>
    Private Shared Function RowDecimal(ByVal row As DataRow, ByVal column As String) As Decimal
        Return If(row.IsNull(column), 0D, Convert.ToDecimal(row(column), Globalization.CultureInfo.InvariantCulture))
    End Function

    Private Sub LinesCellValueChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) _
        Handles GridViewLines.CellValueChanged
        ' Changes made by code are ignored. Only the five editable line columns are written into
        ' the draft; any other column returns before the line is marked changed.
        If _binding Then Return
        Dim line As LineState = LineForHandle(e.RowHandle)
        Dim row As DataRow = GridViewLines.GetDataRow(e.RowHandle)
        If line Is Nothing OrElse row Is Nothing Then Return
        Dim d As VelratoMarbleGroupDraft = line.Draft
        If Object.ReferenceEquals(e.Column, colLineLength) Then
            d.LengthCm = RowDecimal(row, "LengthCm")
        ElseIf Object.ReferenceEquals(e.Column, colLineWidth) Then
            d.WidthCm = RowDecimal(row, "WidthCm")
        ElseIf Object.ReferenceEquals(e.Column, colLineCount) Then
            d.PieceCount = RowDecimal(row, "PieceCount")
        ElseIf Object.ReferenceEquals(e.Column, colLineThickness) Then
            d.ThicknessCm = RowDecimal(row, "ThicknessCm")
        ElseIf Object.ReferenceEquals(e.Column, colLineParcel) Then
            ' Parcel text is trimmed, and a null cell becomes an empty string.
            d.ParcelReference = If(row.IsNull("ParcelReference"), "",
                Convert.ToString(row("ParcelReference"),
                Globalization.CultureInfo.CurrentCulture).Trim())
        Else
            Return
        End If
        line.Changed = True
        _dirtyFlag = True
        ' The current line goes through RefreshGeometry; any other line only has its grid row
        ' rewritten from the draft.
        If line Is _current Then
            RefreshGeometry()
        Else
            RefreshLineRowOf(line)
        End If
    End Sub

    Private Sub LinesValidatingEditor(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs) _
        Handles GridViewLines.ValidatingEditor
        ' Only the count, length, width and thickness columns are checked; parcel and all other
        ' columns pass through unchecked.
        Dim column As GridColumn = GridViewLines.FocusedColumn

        Dim isCount As Boolean = Object.ReferenceEquals(column, colLineCount)
        If Not isCount AndAlso
           Not Object.ReferenceEquals(column, colLineLength) AndAlso
           Not Object.ReferenceEquals(column, colLineWidth) AndAlso
           Not Object.ReferenceEquals(column, colLineThickness) Then Return

        Dim text As String = Convert.ToString(e.Value, Globalization.CultureInfo.CurrentCulture)
        ' An empty count is an error, while an empty dimension becomes 0.
        If String.IsNullOrWhiteSpace(text) Then
            If isCount Then
                e.Valid = False
                e.ErrorText = "اكتب عدد القطع."
            Else
                e.Value = 0D
            End If
            Return
        End If

        Dim value As Decimal
        ' Checks run in this order: parse, then not negative, then the count must be a whole
        ' number from 1 to 1,000,000, then length and width are capped at 100,000. Thickness has
        ' no upper limit. On success the evaluated number replaces the typed text, so operator
        ' text is stored as its computed result.
        If Not EvaluateCalcText(text, value) Then
            e.Valid = False
            e.ErrorText = CalcErrorText
        ElseIf value < 0D Then
            e.Valid = False
            e.ErrorText = "لا تكتب قيمة سالبة."
        ElseIf isCount AndAlso
               (value <= 0D OrElse value <> Decimal.Truncate(value) OrElse value > 1000000D) Then
            e.Valid = False
            e.ErrorText = "عدد القطع عدد صحيح أكبر من صفر."
        ElseIf Not isCount AndAlso
               Not Object.ReferenceEquals(column, colLineThickness) AndAlso value > 100000D Then
            e.Valid = False
            e.ErrorText = "المقاس أكبر من المسموح."
        Else
            e.Value = value
        End If
    End Sub

    ''' <summary>
    ''' Focuses the current line's row, whose row handle is its position in _lines, and optionally
    ''' opens an editor on the given column. When the grid is not created or not visible, only the
    ''' focused row and column are set.
    ''' </summary>
    Private Sub FocusLineCell(ByVal column As GridColumn,
                              Optional ByVal openEditor As Boolean = True)
        If GridControlLines Is Nothing OrElse GridControlLines.IsDisposed OrElse _
           _current Is Nothing Then Return
        Dim view As DevExpress.XtraGrid.Views.Grid.GridView = GridViewLines
        Dim rowIndex As Integer = _lines.IndexOf(_current)
        If rowIndex < 0 OrElse rowIndex >= view.DataRowCount Then Return
        Dim hasFocus As Boolean = GridControlLines.IsHandleCreated AndAlso _
                                  GridControlLines.Visible
        If hasFocus AndAlso view.ActiveEditor Is Nothing Then GridControlLines.Focus()
        SyncLinesFocus()
        If column Is Nothing Then Return
        view.FocusedColumn = column
        If hasFocus Then view.MakeRowVisible(rowIndex)
        ' No editor opens for read-only or non-editable columns. When one opens, its text is
        ' selected so typing replaces it.
        If Not openEditor OrElse Not hasFocus OrElse column.OptionsColumn.ReadOnly OrElse
           Not column.OptionsColumn.AllowEdit Then Return
        view.ShowEditor()
        If view.ActiveEditor IsNot Nothing AndAlso Not view.ActiveEditor.ContainsFocus Then
            view.ActiveEditor.Focus()
        End If
        Dim editor As DevExpress.XtraEditors.TextEdit = TryCast(view.ActiveEditor, DevExpress.XtraEditors.TextEdit)
        If editor IsNot Nothing Then editor.SelectAll()
    End Sub

    ''' <summary>
    ''' Enter walks through length, width, count, thickness and parcel, then leaves the grid through
    ''' AfterParcelStop; an unknown column starts again at length. Returns True even when posting
    ''' fails, so the key is consumed and focus stays on the invalid cell.
    ''' </summary>
    Private Function HandleLinesEnter() As Boolean
        Dim view As DevExpress.XtraGrid.Views.Grid.GridView = GridViewLines
        If view.ActiveEditor IsNot Nothing AndAlso Not view.PostEditor() Then Return True

        Dim columns() As GridColumn = {colLineLength, colLineWidth, colLineCount,
            colLineThickness, colLineParcel}
        Dim index As Integer = Array.IndexOf(columns, view.FocusedColumn)
        If index < 0 Then
            FocusLineCell(colLineLength)
        ElseIf index < columns.Length - 1 Then
            FocusLineCell(columns(index + 1))
        Else
            AfterParcelStop()
        End If
        Return True
    End Function

    ''' <summary>
    ''' After the parcel cell, focus goes to the first step that is needed: the cut technician box
    ''' if it can take focus, then edges, then manual quantity, then the operations grid.
    ''' </summary>
    Private Sub AfterParcelStop()
        If PanelCutWage.Visible AndAlso CutTechnician.Visible AndAlso
           CutTechnician.Enabled AndAlso CutTechnician.TabStop Then
            GoToBox(CutTechnician)
            Return
        End If
        AfterCutTechnician()
    End Sub

    Private Sub AfterCutTechnician()
        If CutEdgesWanted() Then
            GoToBox(CutEdgesBox)
            Return
        End If
        If CutManualRequired() Then
            GoToBox(CutManualQuantity)
            Return
        End If
        EnterGrid()
    End Sub

    ''' <summary>
    ''' Follows the same chain as AfterCutTechnician, without the edges step.
    ''' </summary>
    Private Sub AfterCutEdges()
        If CutManualRequired() Then
            GoToBox(CutManualQuantity)
            Return
        End If
        EnterGrid()
    End Sub

    Private Sub LinesEditorKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Handles only a bare Enter, and not while a lookup is open. The key is suppressed only
        ' when HandleEnterKey reports it handled.
        If _lookupOpen OrElse e.Modifiers <> Keys.None OrElse e.KeyCode <> Keys.Enter Then Return
        If HandleEnterKey() Then
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>شبكة البنود كعنصر تحكم.</summary>
    Private Sub LinesGridKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
        Handles GridViewLines.KeyDown
        LinesEditorKeyDown(sender, e)
    End Sub

    ''' <summary>
    ''' True when the text contains any character from CalcOperators.
    ''' </summary>
    Private Shared Function HasCalcOperator(ByVal text As String) As Boolean
        Return Not String.IsNullOrEmpty(text) AndAlso text.IndexOfAny(CalcOperators) >= 0
    End Function

    ''' <summary>
    ''' Empty text is valid and gives 0. Text without an operator is parsed as a number in the
    ''' current culture, then in the invariant one. Other text goes to CalcQema. NaN, infinity, any
    ''' exception, or a zero result from text containing a nonzero digit count as failure; a
    ''' successful result is rounded to 3 decimals.
    ''' </summary>
    Private Shared Function EvaluateCalcText(ByVal text As String, ByRef value As Decimal) As Boolean
        value = 0D
        Dim vText As String = If(text, "").Trim()
        If vText.Length = 0 Then Return True
        If Not HasCalcOperator(vText) Then
            Return Decimal.TryParse(vText, Globalization.NumberStyles.Number,
                                    Globalization.CultureInfo.CurrentCulture, value) _
                   OrElse Decimal.TryParse(vText, Globalization.NumberStyles.Number,
                                           Globalization.CultureInfo.InvariantCulture, value)
        End If
        Try
            Dim vResult As Double = TelvaBexModule.CalcQema(vText)
            If Double.IsNaN(vResult) OrElse Double.IsInfinity(vResult) Then Return False
            If vResult = 0 AndAlso vText.IndexOfAny("123456789".ToCharArray()) >= 0 Then
                Return False
            End If
            value = Math.Round(CDec(vResult), 3)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Operator characters always pass. Once the box holds an operator, only digits, control keys,
    ''' '.', ',' and space are accepted. Before that, the keystroke goes to OBJ.AllowDicemal with
    ''' the given decimal count.
    ''' </summary>
    Private Shared Sub CalcKey(ByVal sender As Object, ByVal e As KeyPressEventArgs,
                               ByVal decimals As Integer)
        Select Case e.KeyChar
            Case "+"c, "-"c, "*"c, "/"c, "("c, ")"c
            Case Else
                Dim box As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
                If box IsNot Nothing AndAlso HasCalcOperator(box.Text) Then
                    If Not (Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) OrElse
                            e.KeyChar = "."c OrElse e.KeyChar = ","c OrElse e.KeyChar = " "c) Then
                        e.Handled = True
                    End If
                Else
                    OBJ.AllowDicemal(sender, e, decimals)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Count cells pass 0 decimals.
    ''' </summary>
    Private Sub CountCellKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        CalcKey(sender, e, 0)
    End Sub

#End Region

End Class
