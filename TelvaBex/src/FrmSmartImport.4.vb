' Brings tabular data into the import grid from a workbook file, a dropped file or the clipboard,
' and handles editing it from the keyboard. Every load goes through LoadCells. It asks the engine
' for a plan, may open the mapping dialog, and then appends the rows, refreshes the grid and
' validates. Edits go through RunEdit or AfterEdit, which apply an engine operation, refresh the
' grid, schedule a debounced revalidation and can select the pasted block. The form keeps _sheets,
' _sourceFile and _lastPlan between calls so that sheet switching and remapping can reload the
' same source later. _loadingSheets and _replaceOnLoad only change how a single call behaves.
Imports System.ComponentModel
Imports System.IO
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmSmartImport
    Inherits DevExpress.XtraEditors.XtraForm

    ' Set while a sheet switch loads, so LoadCells clears the existing rows only once the load is accepted.
    Private _replaceOnLoad As Boolean

    ''' <summary>
    ''' Reads every sheet of the workbook, picks the sheet to load, fills the sheet picker and loads
    ''' the chosen sheet's cells. On a read failure it returns before any form state changes.
    ''' </summary>
    Private Sub OpenFile(filePath As String)
        Try
            _sheets = SilaImportFileReader.ReadWorkbook(filePath)
        Catch ioEx As IOException
            ' IOException is caught before the general handler so that a locked file gets its own
            ' message asking the user to close the other program.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر فتح الملف؛ إن كان مفتوحاً ببرنامج آخر أغلقه ثم حاول مرة أخرى.", ioEx, "FrmSmartImport.OpenFile", Me,
                "تعذر فتح الملف؛ إن كان مفتوحاً ببرنامج آخر أغلقه ثم حاول مرة أخرى." & vbCrLf & ioEx.Message,
                MessageBoxIcon.Hand, "")
            Return
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر قراءة الملف.", ex, "FrmSmartImport.OpenFile", Me,
                "تعذر قراءة الملف" & vbCrLf & ex.Message, MessageBoxIcon.Hand, "")
            Return
        End Try
        ' The path is stored only after a successful read, so later sheet switches always name the
        ' file that _sheets came from.
        _sourceFile = filePath

        ' Empty sheets and fingerprint sheets are kept out of both the picker and the automatic
        ' choice.
        Dim docSheets = _sheets.Where(Function(s) s.Cells.Count > 0 AndAlso Not s.IsFingerprintSheet).ToList()
        If docSheets.Count = 0 Then
            XtraMessageBox.Show("الملف لا يحتوي على بيانات.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' A fingerprinted sheet wins outright. Otherwise each sheet scores its count of mapped
        ' columns when a header is detected, or 0 when none is. Example: A scores 0, B maps 5 and
        ' C maps 3, so B is chosen. The strict > keeps the earlier sheet on a tie. Starting
        ' bestScore at -1 lets an all-zero workbook still settle on its first sheet.
        Dim chosen = docSheets.FirstOrDefault(Function(s) s.Fingerprint IsNot Nothing)
        If chosen Is Nothing Then
            chosen = docSheets(0)
            Dim bestScore As Integer = -1
            For Each sheet In docSheets
                Dim secondary = SilaImportHeaderDetector.Detect(sheet.Cells, _engine.Profile.Columns)
                Dim score = If(secondary.HasHeader, secondary.Map.Count, 0)
                If score > bestScore Then
                    bestScore = score
                    chosen = sheet
                End If
            Next
        End If

        ' The flag makes CmbSheet_SelectedIndexChanged ignore the selection set below, so filling
        ' the picker does not start a second load with a replace prompt. Finally resets the flag
        ' even if filling the picker throws.
        _loadingSheets = True
        Try
            CmbSheet.Properties.Items.Clear()
            For Each sheet In docSheets
                CmbSheet.Properties.Items.Add(sheet.Name)
            Next
            CmbSheet.SelectedItem = chosen.Name
            ' The picker and its label appear only when there is a real choice between sheets.
            CmbSheet.Visible = docSheets.Count > 1
            LblSheet.Visible = docSheets.Count > 1
        Finally
            _loadingSheets = False
        End Try

        ' _replaceOnLoad is false here, so a newly opened file's rows are added after any rows
        ' already in the grid.
        LoadCells(chosen.Cells, Path.GetFileName(filePath) & If(docSheets.Count > 1, " - " & chosen.Name, ""),
                  chosen.SkipRows, chosen.Fingerprint)
    End Sub

    ''' <summary>
    ''' Reloads the grid from another sheet of the same workbook. It asks for confirmation only when
    ''' rows exist. It then sets _replaceOnLoad so that LoadCells clears rows only after any mapping
    ''' dialog is accepted.
    ''' </summary>
    Private Sub CmbSheet_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbSheet.SelectedIndexChanged
        If _loadingSheets OrElse _sheets Is Nothing Then Return
        ' Sheets are matched by name. With duplicate names, the first matching sheet is used.
        Dim chosen = _sheets.FirstOrDefault(Function(s) s.Name = Convert.ToString(CmbSheet.SelectedItem))
        If chosen Is Nothing Then Return
        If _engine.Summarize().Total > 0 AndAlso
           XtraMessageBox.Show("سيتم استبدال الأسطر الحالية ببيانات الورقة [" & chosen.Name & "]. هل تريد المتابعة؟",
                               "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
            Return
        End If
        _replaceOnLoad = True
        Try
            LoadCells(chosen.Cells, Path.GetFileName(_sourceFile) & " - " & chosen.Name, chosen.SkipRows, chosen.Fingerprint)
        Finally
            _replaceOnLoad = False
        End Try
    End Sub

    ''' <summary>
    ''' The drop cursor appears only for exactly one file that the reader reports as supported.
    ''' Multiple files or other data show no drop effect.
    ''' </summary>
    Private Sub GridControl1_DragEnter(sender As Object, e As DragEventArgs) Handles GridControl1.DragEnter
        Dim paths = TryCast(e.Data.GetData(DataFormats.FileDrop), String())
        e.Effect = If(paths IsNot Nothing AndAlso paths.Length = 1 AndAlso SilaImportFileReader.IsSupported(paths(0)),
                      DragDropEffects.Copy, DragDropEffects.None)
    End Sub

    Private Sub GridControl1_DragDrop(sender As Object, e As DragEventArgs) Handles GridControl1.DragDrop
        Dim paths = TryCast(e.Data.GetData(DataFormats.FileDrop), String())
        ' More than one file, or data that is not a file list, is ignored.
        If paths IsNot Nothing AndAlso paths.Length = 1 Then OpenFile(paths(0))
    End Sub

    ''' <summary>
    ''' Turns raw cell rows into imported rows. skipRows and fingerprint come only from workbook
    ''' sheets; clipboard loads omit them.
    ''' </summary>
    Private Sub LoadCells(cells As IList(Of String()),
                          sourceName As String,
                          Optional skipRows As IEnumerable(Of Integer) = Nothing,
                          Optional fingerprint As SilaDocumentFingerprint = Nothing)
        Dim plan = _engine.PlanLoad(cells, sourceName, skipRows, fingerprint)
        Dim det = plan.Detection

        ' AndAlso binds tighter than OrElse, so a positional detection opens the dialog only when
        ' some source columns are still unmapped. Needed mapping or sniffed detection always opens
        ' it.
        If det.NeedsMapping OrElse det.IsSniffed OrElse det.IsPositional AndAlso det.UnmappedSourceColumns.Count > 0 Then
            ' Cancelling returns before anything changes: no rows are cleared and the previous
            ' _lastPlan stays.
            If Not ShowMapping(plan) Then Return
        End If

        ' Rows are cleared only here, after the mapping is accepted, so a cancelled sheet switch
        ' keeps the old rows.
        If _replaceOnLoad Then _engine.ClearAll()
        ' Kept so that BtnMapping can reload this same source with a new mapping.
        _lastPlan = plan
        AutoShowGroupsFor(plan.Detection.Map.Values)
        Dim added = _engine.AppendRows(plan)
        LblSource.Text = SourceSummary(plan, added)
        RefreshAll()
        RecomputeEmptyColumns()
        ' Validation runs only when rows were actually appended.
        If added > 0 Then ValidateAll()
    End Sub

    ''' <summary>
    ''' Builds the source label as "name : N سطر (notes)". Example: "a.xlsx", 12 rows added, sniffed
    ''' detection and 2 merged rows skipped gives "a.xlsx : 12 سطر (حسب محتوى الأعمدة، تُخطّي 2 صف
    ''' مدموج)". Sniffed takes precedence over positional, and numbers use the invariant culture.
    ''' </summary>
    Private Shared Function SourceSummary(plan As SilaImportLoadPlan, added As Integer) As String
        Dim det = plan.Detection
        Dim notes As New List(Of String)()
        If plan.Fingerprint IsNot Nothing Then
            Dim fp = plan.Fingerprint
            notes.Add("ملف من سيلا: " & fp.KindText _
                      & If(fp.SourceDocumentNo <> "", " رقم " & fp.SourceDocumentNo, "") _
                      & If(fp.SourceDateText <> "", " بتاريخ " & fp.SourceDateText, ""))
        End If
        If det.IsSniffed Then
            notes.Add("حسب محتوى الأعمدة")
        ElseIf det.IsPositional Then
            notes.Add("حسب ترتيب الأعمدة")
        End If
        If plan.SkippedMergedRows > 0 Then notes.Add("تُخطّي " & plan.SkippedMergedRows.ToString(Globalization.CultureInfo.InvariantCulture) & " صف مدموج")
        If plan.SkippedHeaderRows > 0 Then notes.Add("تُخطّي " & plan.SkippedHeaderRows.ToString(Globalization.CultureInfo.InvariantCulture) & " صف عناوين مكرر")
        Return plan.SourceName & " : " & added.ToString(Globalization.CultureInfo.InvariantCulture) & " سطر" _
               & If(notes.Count > 0, " (" & String.Join("، ", notes.ToArray()) & ")", "")
    End Function

    ''' <summary>
    ''' Returns False on cancel and leaves the caller's plan untouched. On OK it replaces plan
    ''' through ByRef with the dialog's plan, with the user's mapping applied.
    ''' </summary>
    Private Function ShowMapping(ByRef plan As SilaImportLoadPlan) As Boolean
        Dim source = plan
        Using dlg As New FrmSmartImportMapping(source, _engine.Profile)
            ' Every replan starts from the source plan, with the header switch the dialog passes.
            dlg.Replan = Function(firstRowIsHeader As Boolean) _engine.Replan(source, firstRowIsHeader)
            dlg.DataRows = Function(candidate As SilaImportLoadPlan) _engine.DataRowIndexes(candidate)
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return False
            ' The mapping is applied to the dialog's final plan after the dialog closes.
            ' RememberMapping runs afterwards, so the remembered plan already includes the user's
            ' mapping.
            plan = dlg.Plan
            SilaImportHeaderDetector.ApplyMapping(plan.Detection, dlg.Mapping, _engine.Profile.Columns)
            If dlg.RememberMapping Then _engine.RememberMapping(plan)
        End Using
        ' Missing required columns only produce a notice. The function still returns True, and the
        ' rows load so the user can fill the gaps in the grid.
        Dim missing = plan.Detection.MissingRequired
        If missing.Count > 0 Then
            ' Captions are listed in profile order, and field names are compared
            ' case-insensitively.
            XtraMessageBox.Show("الأعمدة الإلزامية غير مربوطة: " & String.Join("، ", _
                                (From c In _engine.Profile.Columns
                                 Where c.Required AndAlso missing.Contains(c.FieldName, StringComparer.OrdinalIgnoreCase)
                                 Select c.Caption).ToArray()) & vbCrLf & "يمكنك إكمالها يدوياً في الشبكة.",
                                "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reopens the mapping dialog for the most recent paste or file and swaps its rows for the
    ''' remapped ones.
    ''' </summary>
    Private Sub BtnMapping_Click(sender As Object, e As EventArgs) Handles BtnMapping.Click
        If _busy Then Return
        If _lastPlan Is Nothing Then
            XtraMessageBox.Show("الصق بيانات أو افتح ملفاً أولاً.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        If XtraMessageBox.Show("سيتم حذف أسطر آخر لصق أو ملف وإعادة تحميلها بالربط الجديد. هل تريد المتابعة؟",
                               "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Return
        Dim plan = _lastPlan
        ' The last load's rows are removed only after the dialog is accepted, so cancelling leaves
        ' the current rows untouched.
        If Not ShowMapping(plan) Then Return
        _lastPlan = plan
        ' Only the rows from the last append are removed. Rows entered earlier or by hand stay,
        ' and the remapped plan is appended after them.
        _engine.RemoveRows(_engine.LastAppendedKeys)
        Dim added = _engine.AppendRows(plan)
        LblSource.Text = SourceSummary(plan, added)
        RefreshAll()
        RecomputeEmptyColumns()
        If added > 0 Then ValidateAll()
    End Sub

    Private Sub BtnAddRow_Click(sender As Object, e As EventArgs) Handles BtnAddRow.Click
        ' A new row is entered through the draft row, with its editor opened immediately.
        If _busy OrElse Not EnsureDocumentImportReady() Then Return
        FocusDraftRow(True)
    End Sub

    Private Sub BtnDeleteRows_Click(sender As Object, e As EventArgs) Handles BtnDeleteRows.Click
        DeleteSelectedRows()
    End Sub

    ''' <summary>
    ''' Closing the editor first commits any cell still being typed in. The draft row is never
    ''' deleted. Rows are collected by ClientKey, so a row with several selected cells is removed
    ''' once.
    ''' </summary>
    Private Sub DeleteSelectedRows()
        If _busy Then Return
        GridView1.CloseEditor()
        Dim ids As New HashSet(Of Guid)()
        For Each row In SelectedRows()
            If Not _engine.IsDraftRow(row) Then ids.Add(row.ClientKey)
        Next
        ' With nothing deletable selected, no edit operation is applied.
        If ids.Count = 0 Then Return
        AfterEdit(_engine.ApplyEdit(_engine.Editor.RemoveRows(ids)), False)
    End Sub

    ''' <summary>
    ''' Asks for confirmation only when rows exist. It also drops _lastPlan and _sheets, which turns
    ''' off remapping and sheet switching until a new load.
    ''' </summary>
    Private Sub BtnClear_Click(sender As Object, e As EventArgs) Handles BtnClear.Click
        If _busy Then Return
        If _engine.Summarize().Total > 0 AndAlso
           XtraMessageBox.Show("هل تريد تفريغ كل الأسطر؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Return
        _engine.ClearAll()
        _lastPlan = Nothing
        _sheets = Nothing
        CmbSheet.Visible = False
        LblSheet.Visible = False
        LblSource.Text = "الصق من إكسل (Ctrl+V) أو افتح ملفاً"
        LblProgress.Text = ""
        RefreshAll()
        RecomputeEmptyColumns()
        FocusDraftRow(False)
    End Sub

    ''' <summary>
    ''' Both the control and the view route their keys here. The e.Handled check stops a key that
    ''' was already handled from running twice.
    ''' </summary>
    Private Sub GridControl1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridControl1.KeyDown
        HandleGridKey(e)
    End Sub

    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        HandleGridKey(e)
    End Sub

    ''' <summary>
    ''' Plain Enter commits and moves on. The other shortcuts act only when no cell editor is open,
    ''' so Ctrl+V or Delete inside an editor work on its text.
    ''' </summary>
    Private Sub HandleGridKey(e As KeyEventArgs)
        If e Is Nothing OrElse e.Handled OrElse _busy Then Return
        Dim editing = GridView1.ActiveEditor IsNot Nothing
        If e.KeyCode = Keys.Return AndAlso Not e.Control AndAlso Not e.Alt AndAlso Not e.Shift Then
            Suppress(e)
            ' If PostEditor rejects the typed value, focus stays in the cell.
            If Not editing OrElse GridView1.PostEditor() Then
                GridView1.CloseEditor()
                MoveToNextCell()
            End If
            Return
        End If
        If editing Then Return
        If e.Control AndAlso e.KeyCode = Keys.V Then
            Suppress(e)
            SmartPaste()
        ElseIf e.Control AndAlso e.KeyCode = Keys.D Then
            Suppress(e)
            RunEdit(_engine.Editor.FillDown(SelectedCellRefs()), False)
        ElseIf e.Control AndAlso e.KeyCode = Keys.Z Then
            Suppress(e)
            UndoLast()
        ElseIf e.Control AndAlso e.KeyCode = Keys.Y Then
            Suppress(e)
            RedoLast()
        ElseIf e.Control AndAlso e.KeyCode = Keys.Delete Then
            Suppress(e)
            DeleteSelectedRows()
        ElseIf e.KeyCode = Keys.Delete Then
            Suppress(e)
            RunEdit(_engine.Editor.ClearCells(SelectedCellRefs()), False)
        End If
    End Sub

    ''' <summary>
    ''' SuppressKeyPress also stops the matching KeyPress, so the key does not reach the grid as
    ''' typed input.
    ''' </summary>
    Private Shared Sub Suppress(e As KeyEventArgs)
        e.Handled = True
        e.SuppressKeyPress = True
    End Sub

    ''' <summary>
    ''' Only columns bound to a field count, taken in on-screen order rather than collection order.
    ''' </summary>
    Private Function DataColumns() As List(Of GridColumn)
        Return GridView1.VisibleColumns.Cast(Of GridColumn)() _
            .Where(Function(c) FieldOf(c) <> "").OrderBy(Function(c) c.VisibleIndex).ToList()
    End Function

    ''' <summary>
    ''' Moves right within the row. From the last data column it wraps to the first column of the
    ''' next row. Example: with 3 columns and focus on the third, focus goes to column 1 of the next
    ''' row. On the last row it stays on that row.
    ''' </summary>
    Private Sub MoveToNextCell()
        Dim columns = DataColumns()
        If columns.Count = 0 Then Return
        Dim current = columns.IndexOf(GridView1.FocusedColumn)
        If current < 0 Then
            GridView1.FocusedColumn = columns(0)
            GridView1.ShowEditor()
            Return
        End If
        If current + 1 < columns.Count Then
            GridView1.FocusedColumn = columns(current + 1)
            GridView1.ShowEditor()
            Return
        End If
        ' NormalizeDraft may add or change the draft row, so the view is refreshed before the next
        ' row handle is worked out.
        If _engine.NormalizeDraft() Then GridView1.RefreshData()
        Dim targetHandle = GridView1.FocusedRowHandle + 1
        If targetHandle >= GridView1.RowCount Then targetHandle = GridView1.RowCount - 1
        GridView1.FocusedRowHandle = targetHandle
        GridView1.FocusedColumn = columns(0)
        GridView1.MakeRowVisible(targetHandle)
        GridView1.ShowEditor()
    End Sub

    ''' <summary>
    ''' Focuses the first data column of the book's last row. NormalizeDraft and RefreshData run
    ''' first so the grid already shows the current draft.
    ''' </summary>
    Private Sub FocusDraftRow(showEditor As Boolean)
        _engine.NormalizeDraft()
        GridView1.RefreshData()
        Dim columns = DataColumns()
        If GridView1.RowCount = 0 OrElse columns.Count = 0 Then Return
        Dim handle = GridView1.GetRowHandle(_engine.Book.Count - 1)
        ' When the list index has no grid row handle, the last visible grid row is used instead.
        If handle < 0 Then handle = GridView1.RowCount - 1
        GridControl1.Focus()
        GridView1.ClearSelection()
        GridView1.FocusedRowHandle = handle
        GridView1.FocusedColumn = columns(0)
        GridView1.MakeRowVisible(handle)
        If showEditor Then GridView1.ShowEditor()
    End Sub

    ''' <summary>
    ''' Gives the distinct rows behind the selected cells, or the focused row when no cell is
    ''' selected.
    ''' </summary>
    Private Function SelectedRows() As List(Of SilaImportRow)
        Dim result As New List(Of SilaImportRow)()
        For Each cell In GridView1.GetSelectedCells()
            Dim row = TryCast(GridView1.GetRow(cell.RowHandle), SilaImportRow)
            If row IsNot Nothing AndAlso Not result.Contains(row) Then result.Add(row)
        Next
        If result.Count = 0 Then
            Dim focused = TryCast(GridView1.GetFocusedRow(), SilaImportRow)
            If focused IsNot Nothing Then result.Add(focused)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Converts the grid selection into book row indexes through Book.IndexOf, so references follow
    ''' the book's order rather than grid handles. Unbound columns are skipped, and the focused cell
    ''' is the fallback.
    ''' </summary>
    Private Function SelectedCellRefs() As List(Of VelratoImportCellRef)
        Dim result As New List(Of VelratoImportCellRef)()
        For Each cell In GridView1.GetSelectedCells()
            Dim field = FieldOf(cell.Column)
            Dim row = TryCast(GridView1.GetRow(cell.RowHandle), SilaImportRow)
            If field <> "" AndAlso row IsNot Nothing Then
                result.Add(New VelratoImportCellRef(_engine.Book.IndexOf(row), field))
            End If
        Next
        If result.Count = 0 Then
            Dim field = FieldOf(GridView1.FocusedColumn)
            Dim row = TryCast(GridView1.GetFocusedRow(), SilaImportRow)
            If field <> "" AndAlso row IsNot Nothing Then
                result.Add(New VelratoImportCellRef(_engine.Book.IndexOf(row), field))
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Decides what a paste means, in order. Detected headers load the data as a new source. An
    ''' empty book with any multi-column row also loads it. One value with several selected cells
    ''' fills them all. Anything else is pasted as a block at an anchor cell.
    ''' </summary>
    Private Sub SmartPaste()
        If _busy OrElse Not EnsureDocumentImportReady() Then Return
        Dim cells = ReadClipboardCells()
        If cells Is Nothing Then Return
        Dim detection = SilaImportHeaderDetector.Detect(cells, _engine.Profile.Columns)
        If detection.HasHeader Then
            LoadCells(cells, "الحافظة")
            Return
        End If

        If _engine.Summarize().Total = 0 AndAlso cells.Any(Function(r) r.Length > 1) Then
            LoadCells(cells, "الحافظة")
            Return
        End If

        Dim selection = SelectedCellRefs()
        If cells.Count = 1 AndAlso cells(0).Length = 1 AndAlso selection.Count > 1 Then
            RunEdit(_engine.Editor.FillSelection(selection, cells(0)(0)), False)
            Return
        End If

        Dim targetRowObj = TryCast(GridView1.GetFocusedRow(), SilaImportRow)
        ' With no focused row, the paste targets the book's last row.
        Dim targetRowIndex = If(targetRowObj Is Nothing, _engine.Book.Count - 1, _engine.Book.IndexOf(targetRowObj))
        Dim targetFieldName = FieldOf(GridView1.FocusedColumn)
        If targetFieldName = "" Then
            Dim columns = DataColumns()
            targetFieldName = If(columns.Count = 0, "", FieldOf(columns(0)))
        End If
        If selection.Count > 0 Then
            ' The anchor is the topmost selected row, then its leftmost field in editor order.
            ' Example: cells (row 4, field 2), (row 3, field 5) and (row 3, field 1) give row 3,
            ' field 1.
            Dim anchor = selection.OrderBy(Function(c) c.RowIndex).ThenBy(Function(c) _engine.Editor.FieldIndex(c.FieldName)).First()
            targetRowIndex = anchor.RowIndex
            targetFieldName = anchor.FieldName
        End If
        ' Math.Max turns a -1 index into 0. This covers an empty book or a row that was not found.
        ' Passing True selects the pasted block afterwards.
        RunEdit(_engine.Editor.PasteAt(cells, Math.Max(0, targetRowIndex), targetFieldName), True)
    End Sub

    ''' <summary>
    ''' Tries up to 6 times with an 80 ms pause, because the clipboard can be briefly locked by
    ''' another process or still empty. Only a failure on the sixth try is reported. If the text
    ''' stays empty, the parse finds nothing and the user gets the no-data message.
    ''' </summary>
    Private Function ReadClipboardCells() As List(Of String())
        Dim text As String = ""
        For attempt As Integer = 1 To 6
            Try
                If Clipboard.ContainsText(TextDataFormat.UnicodeText) Then text = Clipboard.GetText(TextDataFormat.UnicodeText)
            Catch ex As Exception
                If attempt = 6 Then
                    FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر قراءة الحافظة.", ex, "FrmSmartImport.ReadClipboardCells", Me,
                        "تعذر قراءة الحافظة" & vbCrLf & ex.Message, MessageBoxIcon.Hand, "")
                    Return Nothing
                End If
            End Try
            If text <> "" Then Exit For
            Threading.Thread.Sleep(80)
        Next
        Dim cells = VelratoImportClipboardParser.Parse(text)
        If cells.Count = 0 Then
            XtraMessageBox.Show("لا توجد بيانات في الحافظة. انسخ الخلايا من إكسل ثم اضغط لصق.",
                                "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return Nothing
        End If
        Return cells
    End Function

    ''' <summary>
    ''' The editor is closed first so an open cell does not hold or overwrite a value the operation
    ''' changes.
    ''' </summary>
    Private Sub RunEdit(operation As VelratoImportEditOperation, selectPasted As Boolean)
        GridView1.CloseEditor()
        AfterEdit(_engine.ApplyEdit(operation), selectPasted)
    End Sub

    Private Sub UndoLast()
        If Not _engine.Editor.CanUndo Then
            LblProgress.Text = "لا يوجد ما يُتراجع عنه"
            Return
        End If
        Dim operation = _engine.UndoEdit()
        AfterEdit(operation, False)
        ' This replaces the message AfterEdit just set, so the label reads as an undo.
        LblProgress.Text = "تم التراجع: " & If(operation Is Nothing, "", operation.Message)
    End Sub

    Private Sub RedoLast()
        If Not _engine.Editor.CanRedo Then
            LblProgress.Text = "لا يوجد ما يُعاد"
            Return
        End If
        Dim operation = _engine.RedoEdit()
        AfterEdit(operation, False)
        LblProgress.Text = "تمت الإعادة: " & If(operation Is Nothing, "", operation.Message)
    End Sub

    ''' <summary>
    ''' Debounces revalidation: each call restarts the 700 ms timer, so a burst of edits produces
    ''' one RevalidateTick after the last edit. The timer is skipped once the book exceeds
    ''' RevalidateRowLimit, and it is created and wired only once.
    ''' </summary>
    Private Sub ScheduleRevalidation()
        If _engine Is Nothing OrElse _engine.Book.Count > RevalidateRowLimit Then Return
        If _revalidateTimer Is Nothing Then
            _revalidateTimer = New Timer() With {.Interval = 700}
            AddHandler _revalidateTimer.Tick, AddressOf RevalidateTick
        End If
        _revalidateTimer.Stop()
        _revalidateTimer.Start()
    End Sub

    ''' <summary>
    ''' Always refreshes the grid. Revalidation is scheduled and the pasted block can be selected
    ''' only for a non-empty operation. An empty operation just shows its message, or "لم يتغير شيء"
    ''' when the message is blank.
    ''' </summary>
    Private Sub AfterEdit(operation As VelratoImportEditOperation, selectPasted As Boolean)
        RefreshAll()
        If operation IsNot Nothing AndAlso Not operation.IsEmpty Then ScheduleRevalidation()

        If operation Is Nothing OrElse operation.IsEmpty Then
            If operation IsNot Nothing Then LblProgress.Text = If(operation.Message = "", "لم يتغير شيء", operation.Message)
            Return
        End If

        LblProgress.Text = operation.Message
        If selectPasted AndAlso operation.FirstRowIndex >= 0 AndAlso operation.FirstFieldIndex >= 0 Then
            Dim fields = _engine.Editor.Fields
            Dim firstColumn = GridView1.Columns.ColumnByFieldName(ColumnPrefix & fields(operation.FirstFieldIndex))
            ' The last field and last row are clamped to their bounds. Example: with 4 fields and
            ' LastFieldIndex 6, field index 3 is used. The block is selected only if both corner
            ' columns and row handles exist.
            Dim lastColumn = GridView1.Columns.ColumnByFieldName(ColumnPrefix & fields(Math.Min(operation.LastFieldIndex, fields.Count - 1)))
            Dim firstHandle = GridView1.GetRowHandle(operation.FirstRowIndex)
            Dim lastHandle = GridView1.GetRowHandle(Math.Min(operation.LastRowIndex, _engine.Book.Count - 1))
            If firstColumn IsNot Nothing AndAlso lastColumn IsNot Nothing AndAlso firstHandle >= 0 AndAlso lastHandle >= 0 Then
                GridView1.ClearSelection()
                GridView1.FocusedRowHandle = firstHandle
                GridView1.FocusedColumn = firstColumn
                GridView1.SelectCells(firstHandle, firstColumn, lastHandle, lastColumn)
                GridView1.MakeRowVisible(lastHandle)
            End If
        End If
    End Sub
End Class
