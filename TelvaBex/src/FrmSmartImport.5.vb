' Provides the interactive side of the smart import form: the grid's context menu, keyboard
' shortcuts, the status filter, printing, template export, closing rules, busy-state locking, and
' the summary and new-values panels. Most actions go through the shared _engine. Its Editor builds
' edits that RunEdit applies. Its Book, Profile, Preview and Summarize results decide what the
' grid, tree and labels show. The _busy flag, set in SetBusy, gates most handlers so that edits,
' printing and closing wait while a long operation such as a cancellable save runs. After edits,
' ValidateAll or ValidateAllAsync recomputes row status, and RefreshAll pushes the results to the
' grid, summary line and new-values tree.
Imports System.ComponentModel
Imports System.Drawing
Imports DevExpress.XtraEditors
Imports System.Linq
Imports System.Threading
Imports ZaldaTor

Partial Public Class FrmSmartImport
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Grid context menu "

    ''' <summary>
    ''' Replaces the grid's built-in menu with PopupMenuGrid for clicks on a row or row cell while
    ''' not busy. If the clicked cell isn't already selected, the selection shrinks to that one cell
    ''' and focus moves to it, so the menu commands (which read the selection and the focused cell)
    ''' act on what was clicked. A click inside an existing multi-cell selection keeps that
    ''' selection.
    ''' </summary>
    Private Sub GridView1_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles GridView1.PopupMenuShowing
        If e.HitInfo Is Nothing Then Return
        If Not e.HitInfo.InRow AndAlso Not e.HitInfo.InRowCell Then Return
        If _busy Then Return

        If e.HitInfo.InRowCell AndAlso Not GridView1.IsCellSelected(e.HitInfo.RowHandle, e.HitInfo.Column) Then
            GridView1.ClearSelection()
            GridView1.FocusedRowHandle = e.HitInfo.RowHandle
            GridView1.FocusedColumn = e.HitInfo.Column
            GridView1.SelectCell(e.HitInfo.RowHandle, e.HitInfo.Column)
        End If

        ' Undo and redo availability is re-read from the editor's history each time the menu
        ' opens.
        MnuUndo.Enabled = _engine.Editor.CanUndo
        MnuRedo.Enabled = _engine.Editor.CanRedo

        Dim suggestion = FocusedSuggestion()
        ' The apply-suggestion item is hidden when the focused cell has no suggestion; otherwise
        ' its caption shows the suggested text.
        MnuApplySuggestion.Visibility = If(suggestion = "", DevExpress.XtraBars.BarItemVisibility.Never, DevExpress.XtraBars.BarItemVisibility.Always)
        MnuApplySuggestion.Caption =
            If(suggestion = "", "استبدل بالمقترح", "استبدل بالمقترح: " & suggestion)

        ' Setting Allow to False suppresses the default grid menu. The grid-relative click point
        ' is converted to screen coordinates to place PopupMenuGrid.
        e.Allow = False
        PopupMenuGrid.ShowPopup(GridControl1.PointToScreen(e.Point))
    End Sub

    Private Sub MnuPasteCells_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles MnuPasteCells.ItemClick
        If Not _busy Then SmartPaste()
    End Sub

    Private Sub MnuPasteRows_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles MnuPasteRows.ItemClick
        PasteFromClipboard()
    End Sub

    Private Sub MnuFillDown_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles MnuFillDown.ItemClick
        If Not _busy Then RunEdit(_engine.Editor.FillDown(SelectedCellRefs()), False)
    End Sub

    Private Sub MnuClearCells_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles MnuClearCells.ItemClick
        If Not _busy Then RunEdit(_engine.Editor.ClearCells(SelectedCellRefs()), False)
    End Sub

    Private Sub MnuDeleteRows_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles MnuDeleteRows.ItemClick
        DeleteSelectedRows()
    End Sub

    Private Sub MnuUndo_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles MnuUndo.ItemClick
        If Not _busy Then UndoLast()
    End Sub

    Private Sub MnuRedo_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles MnuRedo.ItemClick
        If Not _busy Then RedoLast()
    End Sub

    ''' <summary>
    ''' Looks up the focused column's field in the focused row's Suggestions dictionary. Returns an
    ''' empty string, never Nothing, when there is no focused import row, the column maps to no
    ''' field, the field has no entry, or the stored value is Nothing.
    ''' </summary>
    Private Function FocusedSuggestion() As String
        Dim row = TryCast(GridView1.GetFocusedRow(), SilaImportRow)
        Dim field As String = FieldOf(GridView1.FocusedColumn)
        Dim suggestion As String = Nothing
        If row Is Nothing OrElse field = "" OrElse Not row.Suggestions.TryGetValue(field, suggestion) Then Return ""
        Return If(suggestion, "")
    End Function

    Private Sub MnuApplySuggestion_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles MnuApplySuggestion.ItemClick
        If _busy Then Return
        Dim row = TryCast(GridView1.GetFocusedRow(), SilaImportRow)
        Dim field As String = FieldOf(GridView1.FocusedColumn)
        Dim suggestion As String = FocusedSuggestion()
        If row Is Nothing OrElse field = "" OrElse suggestion = "" Then Return

        ' The suggestion is applied across the whole Book, not just the focused row. Every row
        ' whose text in this field matches the focused cell's current text ordinally
        ' (case-sensitive) becomes a target. Targets use Book positions, so filtered-out rows are
        ' included too. For example, if rows at Book positions 2, 5 and 9 hold the same text, one
        ' FillSelection edit covers all three.
        Dim originalValue = row.GetText(field)
        Dim targets As New List(Of VelratoImportCellRef)()
        For i = 0 To _engine.Book.Count - 1
            If String.Equals(_engine.Book(i).GetText(field), originalValue, StringComparison.Ordinal) Then
                targets.Add(New VelratoImportCellRef(i, field))
            End If
        Next
        RunEdit(_engine.Editor.FillSelection(targets, suggestion), False)
        ' Revalidation follows so that row statuses reflect the replaced values.
        ValidateAll()
    End Sub

#End Region

#Region " Keyboard shortcuts "

    ''' <summary>
    ''' Shortcuts act only when no cell editor is open, so keys typed into a cell still reach the
    ''' editor. Escape with no modifiers defers to VelratoEscClose.ShouldClose and then
    ''' CloseFromEsc, which may stop a save instead of closing. F4 acts only when the focused column
    ''' has a lookup definition. The remaining keys trigger their buttons through PerformClick.
    ''' </summary>
    Private Sub FrmSmartImport_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If GridView1.ActiveEditor IsNot Nothing Then Return
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
                    e.Handled = True
                    CloseFromEsc()
                End If
            Case Keys.F4
                If FocusedLookupDefinition() IsNot Nothing Then
                    e.Handled = True
                    OpenFocusedLookup()
                End If
            Case Keys.F5
                e.Handled = True
                BtnValidate.PerformClick()
            Case Keys.F1
                e.Handled = True
                BtnClear.PerformClick()
            Case Keys.F10
                e.Handled = True
                BtnSave.PerformClick()
            Case Keys.F12
                e.Handled = True
                BtnPrint.PerformClick()
        End Select
    End Sub

#End Region

#Region " Filters "

    ''' <summary>
    ''' While checked, only rows whose StatusCode is 3 or 6 are shown; an empty string removes the
    ''' filter. The numbers are formatted with InvariantCulture so the filter expression doesn't
    ''' depend on the user's locale.
    ''' </summary>
    Private Sub BtnErrorsOnly_CheckedChanged(sender As Object, e As EventArgs) Handles BtnErrorsOnly.CheckedChanged
        GridView1.ActiveFilterString =
            If(BtnErrorsOnly.Checked,
               "[StatusCode] = " & (3).ToString(System.Globalization.CultureInfo.InvariantCulture) &
               " OR [StatusCode] = " & (6).ToString(System.Globalization.CultureInfo.InvariantCulture),
               "")
    End Sub

    Private Sub BtnValidate_Click(sender As Object, e As EventArgs) Handles BtnValidate.Click
        ValidateAll()
    End Sub

#End Region

#Region " Dialogs and printing "

    ''' <summary>
    ''' Asks how to treat items that already exist. The Yes, No and Cancel results are relabelled in
    ''' the Showing handler to mean update them with the new data, skip them, or cancel the import.
    ''' DefaultButtonIndex 1 makes the second button (No, skip) the default. HTML text is off, so
    ''' the message is shown literally.
    ''' </summary>
    Friend Shared Function AskExistingChoice(owner As IWin32Window, count As Integer) As DialogResult
        Dim args As New XtraMessageBoxArgs(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, DevExpress.Utils.DefaultBoolean.[Default], Nothing) With {
            .Owner = owner,
            .Caption = "أصناف موجودة مسبقًا",
            .Text = "بعض أصناف الملف موجودة مسبقًا في النظام (عددها " & count.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")." & ControlChars.NewLine &
                    "ماذا تريد؟",
            .AllowHtmlText = DevExpress.Utils.DefaultBoolean.[False],
            .Icon = SystemIcons.Question,
            .DefaultButtonIndex = 1
        }
        args.Buttons = New Windows.Forms.DialogResult() {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
        ' Captions are set when the box is shown because Buttons holds only result values. The
        ' handler finds each button by its DialogResult and also lays the box out right to left.
        AddHandler args.Showing, Sub(sender2, e)
                                     CType(e.MessageBoxForm, Control).RightToLeft = RightToLeft.Yes
                                     e.Buttons(DialogResult.Yes).Text = "تعديلها بالبيانات الجديدة"
                                     e.Buttons(DialogResult.No).Text = "تخطيها"
                                     e.Buttons(DialogResult.Cancel).Text = "إلغاء الاستيراد"
                                 End Sub
        Return DevExpress.XtraEditors.XtraMessageBox.Show(args)
    End Function

    ''' <summary>
    ''' Returns a newline followed by an indented "caption : count" line, or an empty string when
    ''' the preview has none of that kind, so several kinds can be concatenated and zero-count kinds
    ''' drop out. For example, a count of 4 yields a newline then "  - caption : 4".
    ''' </summary>
    Private Shared Function NewValuesLine(preview As SilaImportLookupPreview, kind As SilaImportNewValueKind, caption As String) As String
        Dim n As Integer = preview.CountOf(kind)
        If n = 0 Then Return ""
        Return ControlChars.NewLine & "  - " & caption & " : " & n.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Builds the report header from the form caption, current user and current time, and adds the
    ''' grid's active filter to it.
    ''' </summary>
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        Dim f As New VelratoReportFrameInfo() With {
            .Title = Text,
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        f.AddGridFilter(GridView1)
        Return f
    End Function

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' Nothing prints while busy or when the engine summarizes zero rows.
        If _busy OrElse _engine.Summarize().Total = 0 Then Return
        ' The printing system and link are disposed when the Using blocks end. For that reason the
        ' viewer's DocumentSource is cleared after the modal preview closes, so FrmReport doesn't
        ' keep a reference to a disposed link. Right-to-left settings are applied before
        ' CreateDocument so the generated pages follow them.
        Using ps As New DevExpress.XtraPrinting.PrintingSystem()
        Using link As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
        ps.Links.Add(link)
        link.Component = GridControl1
        SilaGridPrint.PrepareRightToLeft(link)
        link.RightToLeftLayout = True
        VelratoReportFrame.Apply(link, BuildPrintFrame())
        ps.ExportOptions.PrintPreview.DefaultFileName = Text
        link.CreateDocument()
        With FrmReport
            .docViewer.DocumentSource = link
            .docViewer.Refresh()
            .DocumentTitel = Text
            .DocumentNo = ""
            .HesabNum = ""
            .reciver_number = ""
            .ShowDialog()
            .docViewer.DocumentSource = Nothing
        End With
        End Using
        End Using
        ' The print is logged to user history after the preview closes, whatever the user did
        ' inside it.
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Text & " ]  عند الساعة: " & Now & " ")
    End Sub

    ''' <summary>
    ''' Writes an Excel template for the current profile, with the profile title as the default file
    ''' name. Optional groups not in _shownGroups are passed to the writer as extras. Any failure is
    ''' caught and shown in the error-details dialog. On request, Process.Start opens the file with
    ''' its associated program.
    ''' </summary>
    Private Sub BtnTemplate_Click(sender As Object, e As EventArgs) Handles BtnTemplate.Click
        If _busy OrElse Not EnsureDocumentImportReady() Then Return
        XtraSaveFileDialog1.FileName = _engine.Profile.Title & ".xlsx"
        If XtraSaveFileDialog1.ShowDialog(Me) <> DialogResult.OK Then Return

        Dim path As String = XtraSaveFileDialog1.FileName
        Try
            Dim extraGroups As List(Of String) =
                (From g In _engine.Profile.OptionalGroups() Where Not _shownGroups.Contains(g)).ToList()
            SilaImportTemplateWriter.Write(_engine.Profile, path, extraGroups)
            If XtraMessageBox.Show("تم إنشاء الملف بنجاح، هل تريد فتحه؟", "رسـالة",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Process.Start(path)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ في إنشاء الملف.", ex, "FrmSmartImport.BtnTemplate_Click", Me,
                                                        "خطأ في إنشاء الملف" & ControlChars.NewLine & ex.Message,
                                                        MessageBoxIcon.Error, "")
        End Try
    End Sub

#End Region

#Region " Form lifecycle "

    ''' <summary>
    ''' Escape first tries to stop a running save; the form closes only when RequestStopSave reports
    ''' that no save is running.
    ''' </summary>
    Private Sub CloseFromEsc()
        If RequestStopSave() Then Return
        Close()
    End Sub

    ''' <summary>
    ''' Returns True whenever a save is running with a cancellation source, meaning the caller must
    ''' not close. That holds if cancellation was already requested, and also if the user is asked
    ''' and declines. The prompt explains that entries, receipts, items and accounts keep nothing
    ''' from the sheet, while invoice lines that already entered as drafts remain.
    ''' </summary>
    Private Function RequestStopSave() As Boolean
        If Not _busy OrElse _saveCancellation Is Nothing Then Return False
        If _saveCancellation.IsCancellationRequested Then Return True
        If XtraMessageBox.Show(
                "هل تريد إيقاف الحفظ؟" & vbCrLf &
                "القيود والإيصالات والأصناف والحسابات: لا يُحفظ شيء من الورقة." & vbCrLf &
                "أسطر الفاتورة: تبقى الأسطر التي دخلت مسودة ويتوقف الباقي.",
                "إيقاف الحفظ", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' Cancel only signals the token; the save must observe it. So the label says
            ' "stopping", and this method leaves _busy set.
            _saveCancellation?.Cancel()
            LblProgress.Text = "جاري الإيقاف..."
        End If
        Return True
    End Function

    ''' <summary>
    ''' Closing is refused outright while busy. Otherwise, if any non-blank row is neither Saved nor
    ''' Skipped, the user must confirm closing. The revalidation timer is stopped and disposed only
    ''' when the close actually proceeds, so a cancelled close leaves delayed revalidation running.
    ''' </summary>
    Private Sub FrmSmartImport_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If _busy Then
            e.Cancel = True
            Return
        End If

        If _engine.Book.Any(Function(r) Not r.IsBlank() AndAlso r.Status <> SilaImportRowStatus.Saved AndAlso r.Status <> SilaImportRowStatus.Skipped) AndAlso
           XtraMessageBox.Show("توجد أسطر لم تحفظ. هل تريد الإغلاق؟", "رسـالة",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
            e.Cancel = True
        End If
        If Not e.Cancel AndAlso _revalidateTimer IsNot Nothing Then
            _revalidateTimer.Stop()
            _revalidateTimer.Dispose()
            _revalidateTimer = Nothing
        End If
    End Sub

#End Region

#Region " Busy state "

    ''' <summary>
    ''' Locks or unlocks the listed buttons, the sheet selector and grid editing together with
    ''' _busy, so the UI matches the handlers that check the flag. BtnAcceptVisible is not in the
    ''' list; UpdateAcceptVisibleButton sets its state from _busy. The progress text changes only
    ''' when becoming busy, so the last message stays visible afterwards.
    ''' </summary>
    Private Sub SetBusy(busy As Boolean, text As String)
        _busy = busy
        For Each b In New SimpleButton() {BtnExportDocument, BtnSave, BtnValidate, BtnPaste, BtnOpenFile, BtnAddRow, BtnDeleteRows, BtnMapping, BtnTemplate, BtnPrint, BtnClear, BtnOptionalGroup}
            b.Enabled = Not busy
        Next
        CmbSheet.Enabled = Not busy
        GridView1.OptionsBehavior.Editable = Not busy
        If busy Then LblProgress.Text = text
        UseWaitCursor = busy
    End Sub

#End Region

#Region " Summary and new values "

    ''' <summary>
    ''' Re-reads the grid data, then rebuilds the summary and the new-values tree, and finally
    ''' resizes the columns so that colError fills the remaining width.
    ''' </summary>
    Private Sub RefreshAll()
        GridView1.RefreshData()
        UpdateSummary()
        FillNewValues()
        VelratoGridFillWidthHelper.Apply(GridView1, colError, False)
    End Sub

    ''' <summary>
    ''' Joins the counts from Summarize with " | ". Skipped and saved counts appear only when
    ''' non-zero. An F5 prompt is added while rows exist but the engine hasn't validated. For
    ''' example, 10 rows with 7 valid, 2 warnings, 1 error and nothing skipped or saved, before
    ''' validation, gives five parts.
    ''' </summary>
    Private Sub UpdateSummary()
        Dim s = _engine.Summarize()
        Dim parts As New List(Of String) From {
            "الأسطر : " & s.Total.ToString(System.Globalization.CultureInfo.InvariantCulture),
            "صحيح : " & s.ValidCount.ToString(System.Globalization.CultureInfo.InvariantCulture),
            "تحذير : " & s.WarningCount.ToString(System.Globalization.CultureInfo.InvariantCulture),
            "خطأ : " & s.ErrorCount.ToString(System.Globalization.CultureInfo.InvariantCulture)
        }
        If s.SkippedCount > 0 Then
            parts.Add("سيتم تخطيه : " & s.SkippedCount.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End If
        If s.SavedCount > 0 Then
            parts.Add("محفوظ : " & s.SavedCount.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End If
        If Not _engine.IsValidated AndAlso s.Total > 0 Then
            parts.Add("(اضغط F5 للتحقق)")
        End If
        LblSummary.Text = String.Join("   |   ", parts.ToArray())
        UpdateAcceptVisibleButton()
    End Sub

    ''' <summary>
    ''' Walks grid row handles 0 to RowCount-1, so only rows passing the current filter are
    ''' considered. Keeps the non-blank rows that CanAccept.
    ''' </summary>
    Private Function VisibleAcceptableRows() As List(Of SilaImportRow)
        Dim rows As New List(Of SilaImportRow)()
        For i = 0 To GridView1.RowCount - 1
            Dim r = TryCast(GridView1.GetRow(i), SilaImportRow)
            If r IsNot Nothing AndAlso Not r.IsBlank() AndAlso r.CanAccept Then rows.Add(r)
        Next
        Return rows
    End Function

    ''' <summary>
    ''' The button is visible only when the profile allows accepting errors. Its caption toggles.
    ''' When every visible acceptable row is already accepted, it offers to revert all of them;
    ''' otherwise it offers to accept the unaccepted ones. For example, with 5 visible acceptable
    ''' rows and 2 accepted it shows 3; with all 5 accepted it offers to revert 5.
    ''' </summary>
    Private Sub UpdateAcceptVisibleButton()
        Dim enabled As Boolean = _engine IsNot Nothing AndAlso _engine.Profile.AllowsAcceptingErrors
        BtnAcceptVisible.Visible = enabled
        If enabled Then
            Dim rows = VisibleAcceptableRows()
            Dim unaccepted As Integer = rows.Where(Function(r) Not r.Accepted).Count()
            BtnAcceptVisible.Enabled = (rows.Count > 0 AndAlso Not _busy)
            BtnAcceptVisible.Text =
                If(rows.Count > 0 AndAlso unaccepted = 0,
                    "إلغاء تجاوز الظاهر (" & rows.Count.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")",
                    "تجاوز الظاهر (" & unaccepted.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")")
        End If
    End Sub

    ''' <summary>
    ''' A filter change alters which rows are visible, so the button's counts are recomputed.
    ''' </summary>
    Private Sub GridView1_ColumnFilterChanged(sender As Object, e As EventArgs) Handles GridView1.ColumnFilterChanged
        UpdateAcceptVisibleButton()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree from the engine preview inside an unbound load; the Finally block ends the
    ''' load even if appending throws. Each node is recorded by Key so that later values can attach
    ''' under their ParentKey. A parent must come before its children in NewValues; otherwise the
    ''' lookup fails and the child becomes a root node. The third column is the number of rows that
    ''' reference the value.
    ''' </summary>
    Private Sub FillNewValues()
        Dim preview As SilaImportLookupPreview = _engine.Preview
        TreeNewValues.BeginUnboundLoad()
        Try
            TreeNewValues.ClearNodes()
            Dim nodes As New Dictionary(Of String, DevExpress.XtraTreeList.Nodes.TreeListNode)(StringComparer.Ordinal)
            For Each value In preview.NewValues
                Dim parent As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
                If value.ParentKey <> "" Then nodes.TryGetValue(value.ParentKey, parent)
                Dim display As String = value.DisplayText & If(value.SimilarHint <> "", "  (" & value.SimilarHint & ")", "")
                Dim node = TreeNewValues.AppendNode(New Object() {display, value.KindText, value.RowNumbers.Count}, parent)
                node.Tag = value
                ' A duplicate key overwrites the entry, so later children attach to the newest
                ' node with that key.
                nodes(value.Key) = node
            Next
            TreeNewValues.ExpandAll()
        Finally
            TreeNewValues.EndUnboundLoad()
        End Try
        ' Without new values, only Panel2 is shown.
        SplitMain.PanelVisibility =
            If(preview.NewValues.Count > 0, DevExpress.XtraEditors.SplitPanelVisibility.Both,
                                            DevExpress.XtraEditors.SplitPanelVisibility.Panel2)
    End Sub

    ''' <summary>
    ''' Moves to the first row listed for the value by searching the visible grid rows for its
    ''' RowNo. If that row is filtered out, nothing happens.
    ''' </summary>
    Private Sub TreeNewValues_DoubleClick(sender As Object, e As EventArgs) Handles TreeNewValues.DoubleClick
        Dim value = TryCast(TreeNewValues.FocusedNode?.Tag, SilaImportNewValue)
        If value Is Nothing OrElse value.RowNumbers.Count = 0 Then Return
        Dim rowNo As Integer = value.RowNumbers(0)
        For i = 0 To GridView1.RowCount - 1
            Dim r = TryCast(GridView1.GetRow(i), SilaImportRow)
            If r IsNot Nothing AndAlso r.RowNo = rowNo Then
                GridView1.ClearSelection()
                GridView1.FocusedRowHandle = i
                GridView1.MakeRowVisible(i)
                GridControl1.Focus()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reapplies the fill-width layout whenever GridControl1 is resized.
    ''' </summary>
    Private Sub GridView1_Layout(sender As Object, e As EventArgs) Handles GridControl1.Resize
        VelratoGridFillWidthHelper.Apply(GridView1, colError, False)
    End Sub

#End Region

#Region " Grid events "

    ''' <summary>
    ''' Toggles acceptance only for clicks in colAccept on a data row (handle 0 or more), while
    ''' idle, when the profile allows it and the row CanAccept. The message reports either that the
    ''' row's errors were overridden, so it enters the save with its reasons kept as warnings, or
    ''' that its errors were restored. Validation then reruns asynchronously.
    ''' </summary>
    Private Async Sub GridView1_RowCellClick(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellClickEventArgs) Handles GridView1.RowCellClick
        If e.Column IsNot colAccept OrElse e.RowHandle < 0 OrElse _busy OrElse Not _engine.Profile.AllowsAcceptingErrors Then Return
        Dim row = TryCast(GridView1.GetRow(e.RowHandle), SilaImportRow)
        If row Is Nothing OrElse Not row.CanAccept Then Return

        _engine.ToggleAccepted(row)
        LblProgress.Text =
            If(row.Accepted,
               "تجاوزت أخطاء السطر " & row.RowNo.ToString(System.Globalization.CultureInfo.InvariantCulture) &
               "؛ سيدخل الحفظ وتبقى أسبابه تنبيهًا.",
               "أُعيدت أخطاء السطر " & row.RowNo.ToString(System.Globalization.CultureInfo.InvariantCulture) & ".")
        Await ValidateAllAsync()
    End Sub

#End Region

End Class
