' Handles the journal-entry line grid at three points: posting, closing the form, and editing
' notes. It also covers recovery when loading lines fails and the Excel import and export entry
' points. Before posting, all started lines and the line order are saved. The lines are then
' reloaded from the database and compared with the in-memory book, and totals are set from the
' stored rows. A shared entry state is taken with TryBegin and released with Complete, so posting
' checks cannot overlap other grid actions. Smart-import visibility is recomputed after Load and
' whenever QaidID changes. The import dialog is configured through PrepareDocumentExcelImport.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraSpreadsheet
Imports Newtonsoft.Json

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

#Region "cross-cutting"

    ''' <summary>
    ''' Returns True when posting may go ahead. On False, errorText holds the message, except when
    ''' SilaQaidSaveFeedback reports the failure as handled elsewhere; then errorText stays empty.
    ''' </summary>
    Friend Function QaidQuickPrepareForPosting(ByRef errorText As String) As Boolean
        errorText = ""
        If Not _qaidQuickGridEnabled Then Return True
        ' This returns before the Try block, so Complete in Finally only runs when TryBegin
        ' actually took the state.
        If Not _qaidQuickState.TryBegin(VelratoQaidEntryState.Posting) Then
            errorText = "يوجد إجراء آخر جارٍ على بنود القيد."
            Return False
        End If

        Try
            ' The header identity check only applies to an entry that already has an ID; a new
            ' entry skips it.
            If OBJ.ToDec(QaidID.Text, Nothing) > 0 Then
                Dim headerError As String = ""
                If Not QaidQuickRestoreAndValidateHeaderIdentity(headerError, True, "", -1) Then
                    errorText = headerError
                    Return False
                End If
            End If

            ' A value that cannot be posted from the active editor blocks posting, so an
            ' unaccepted cell value is never saved.
            If GridView1.ActiveEditor IsNot Nothing AndAlso Not GridView1.PostEditor Then
                errorText = "تعذر تثبيت القيمة الحالية في بند القيد."
                Return False
            End If

            ' Pushes pending edits of the focused row into its bound line object before the
            ' unsaved lines are filtered.
            GridView1.UpdateCurrentRow()
            ' Picks lines the user started that are either new (IDNumber <= 0) or edited; blank
            ' untouched rows are skipped. ToList fixes the set before saving, because saving can
            ' change the flags used by the filter.
            Dim unsavedLines = _qaidQuickBook.Lines.
                Where(Function(line) line IsNot Nothing AndAlso line.HasStarted AndAlso (line.IDNumber <= 0 OrElse line.IsDirty)).
                ToList()
            For Each draft In unsavedLines
                ' Stops at the first line that fails to save; lines saved before it in this loop
                ' stay saved.
                Dim result = QaidQuickSaveLine(draft, False, False)
                If result.Status <> SilaQaidLineSaveStatus.Saved Then
                    If SilaQaidSaveFeedback.IsHandledElsewhere(result) Then Return False
                    errorText = SilaQaidSaveFeedback.MessageFor(result)
                    ' Falls back to a generic message when MessageFor returns an empty string.
                    If errorText = "" Then errorText = "يوجد بند قيد غير مكتمل أو غير محفوظ."
                    QaidQuickFocusSaveIssue(draft, result, colCurrma)
                    Return False
                End If
            Next

            ' Line order is saved only after every line has saved; a failure here still blocks
            ' posting.
            If Not QaidQuickSaveOrder(False, False) Then
                errorText = "تعذر حفظ ترتيب الأسطر. راجع القيد قبل ترحيله."
                Return False
            End If

            ' Reloads lines by the current QaidID, so the checks below compare against what the
            ' database actually holds rather than the grid.
            Dim savedLines = _qaidQuickWriter.LoadLines(CLng(OBJ.ToDec(QaidID.Text, Nothing)))
            ' An empty stored set is only an error for an entry that already has an ID.
            If OBJ.ToDec(QaidID.Text, Nothing) > 0 AndAlso savedLines.Count = 0 Then
                errorText = "لا يمكن ترحيل قيد بدون بنود محفوظة. أضف بندًا واحدًا على الأقل أولاً."
                Return False
            End If

            Dim messageLines = _qaidQuickBook.PersistedLines
            ' For example, three persisted lines in the grid but two rows returned from the
            ' database fails here, before any per-line comparison.
            If savedLines.Count <> messageLines.Count Then
                errorText = "عدد بنود القيد في قاعدة البيانات لا يطابق الجريد."
                Return False
            End If

            ' Each persisted grid line is matched to a stored row by IDNumber and compared with
            ' PersistedMatches. The first missing or differing line is focused in the Note column.
            For Each messageLine In messageLines
                Dim expected = messageLine
                Dim savedLine = savedLines.FirstOrDefault(Function(line) line.IDNumber = expected.IDNumber)
                If savedLine Is Nothing OrElse Not SilaQaidLineSqlWriter.PersistedMatches(expected, savedLine) Then
                    errorText = "أحد بنود القيد لم يثبت في قاعدة البيانات."
                    QaidQuickFocusLine(expected, colNote, True)
                    Return False
                End If
            Next

            ' Totals of ma and da come from the stored rows, not the grid, so the captured and
            ' displayed sums match the database.
            CaptureQaidOutputTotals(savedLines.Sum(Function(line) line.ma), savedLines.Sum(Function(line) line.da))

            SumMa.Text = OBJ.ToDec(savedLines.Sum(Function(line) line.ma), "n3")
            SumDa.Text = OBJ.ToDec(savedLines.Sum(Function(line) line.da), "n3")
            Return True
        Catch ex As Exception
            errorText = "تعذر التحقق من حفظ جميع بنود القيد."
            VelratoQaidQuickGridDiagnostics.Write( _
                "POST_VERIFY_FAILED", Guid.NewGuid(), CLng(OBJ.ToDec(QaidID.Text, Nothing)), 0L, _
                VelratoQaidEntryState.Posting, "VERIFY_FAILED", 0L)
            Return False
        Finally
            ' Releases the state on every path after TryBegin, including the early returns inside
            ' Try.
            _qaidQuickState.Complete()
        End Try
    End Function

    ''' <summary>
    ''' Returns True when it cancelled the close and dealt with it itself. Returning False lets
    ''' closing continue, including after the user chose to discard changes.
    ''' </summary>
    Friend Function QaidQuickHandleClosing(e As FormClosingEventArgs) As Boolean
        If Not _qaidQuickGridEnabled OrElse e Is Nothing OrElse _qaidQuickBook Is Nothing Then Return False
        If GridView1.ActiveEditor IsNot Nothing AndAlso Not GridView1.PostEditor Then
            e.Cancel = True
            XtraMessageBox.Show("تعذر تثبيت القيمة الحالية. الرجاء مراجعتها قبل إغلاق القيد.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return True
        End If

        GridView1.UpdateCurrentRow()
        ' Finds the first unsaved line: a started new line, or a stored line with edits.
        Dim draft = _qaidQuickBook.Lines.FirstOrDefault(Function(line) line IsNot Nothing AndAlso _
            ((line.IDNumber <= 0 AndAlso line.HasStarted) OrElse (line.IDNumber > 0 AndAlso line.IsDirty)))
        ' Closes without a prompt only when there is no such line and the order is unchanged.
        If draft Is Nothing AndAlso Not _qaidQuickBook.OrderDirty Then Return False

        ' The default button is No, so pressing Enter keeps the form open.
        Dim answer = XtraMessageBox.Show("توجد أسطر أو تعديلات أو ترتيب لم يتم حفظه. هل تريد تجاهلها والخروج؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
        If answer = DialogResult.No Then
            e.Cancel = True
            If draft IsNot Nothing Then
                Dim validation = VelratoQaidLineValidator.Validate(draft, QaidQuickValidationContext())
                ' Focuses the draft at the field the validator points to, defaulting to the Currma
                ' column.
                QaidQuickFocusLine(draft, QaidQuickColumn(validation.FocusField, colCurrma), True)
            End If
            Return True
        End If
        Return False
    End Function

    Friend Sub QaidQuickAttachNoteEditor()
        ' Detaching first prevents a second KeyDown subscription and drops the handler from any
        ' previous editor.
        QaidQuickDetachNoteEditor()
        _qaidQuickNoteEditor = GridView1.ActiveEditor
        If _qaidQuickNoteEditor IsNot Nothing Then AddHandler _qaidQuickNoteEditor.KeyDown, AddressOf QaidQuickNoteEditorKeyDown
    End Sub

    Friend Sub QaidQuickDetachNoteEditor()
        If _qaidQuickNoteEditor Is Nothing Then Return
        RemoveHandler _qaidQuickNoteEditor.KeyDown, AddressOf QaidQuickNoteEditorKeyDown
        _qaidQuickNoteEditor = Nothing
    End Sub

    Private Sub QaidQuickNoteEditorKeyDown(sender As Object, e As KeyEventArgs)
        ' Shift+Enter in the note column inserts a line break at the caret instead of leaving the
        ' cell. Shift+Enter outside a MemoEdit here is swallowed without reaching the shared
        ' handler.
        If e.KeyCode = Keys.Enter AndAlso e.Shift AndAlso GridView1.FocusedColumn Is colNote Then
            Dim memo = TryCast(sender, MemoEdit)
            If memo IsNot Nothing Then
                Dim selectionStart = memo.SelectionStart
                ' For example, text "ab" with the caret at 1 becomes "a", newline, "b", and the
                ' caret moves to 1 + NewLine.Length, just after the break.
                memo.Text = memo.Text.Insert(selectionStart, Environment.NewLine)
                memo.SelectionStart = selectionStart + Environment.NewLine.Length
                e.Handled = True
                e.SuppressKeyPress = True
                ' Posting and refreshing the row lets the grid redraw the taller note right away.
                GridView1.PostEditor()
                GridView1.RefreshRow(GridView1.FocusedRowHandle)
                GridView1.LayoutChanged()
            End If
            Return
        End If
        ' All other keys go to the grid's shared key handling.
        QaidQuickHandleKeyDown(e)
    End Sub

    Private Sub QaidQuickShowLoadFailed(requestVersion As Integer, requestedQaidID As Long, focusedRowIDNumber As Integer, ensureFocusedRowVisible As Boolean)
        ' A request whose version no longer matches _qaidQuickLoadVersion has been replaced by a
        ' newer load, so its failure is ignored.
        If IsDisposed OrElse Disposing OrElse requestVersion <> _qaidQuickLoadVersion Then Return
        VelratoQaidQuickGridDiagnostics.Write("LOAD_FAILED", Guid.NewGuid(), requestedQaidID, 0L, _qaidQuickState.State, "LOAD_FAILED", 0L)
        _qaidQuickLoading = False
        _qaidQuickLoadFailed = True
        ' An empty book replaces any partly loaded lines, so the grid and totals show nothing
        ' stale.
        _qaidQuickBook = New VelratoQaidLineBook()
        GridControl1.DataSource = _qaidQuickBook.Lines
        QaidQuickRefreshTotals()
        QaidQuickApplyModeLayout()
        ' Retry clears the failure flag and reloads with the same focus arguments; Cancel leaves
        ' the empty grid in place.
        If XtraMessageBox.Show("تعذر تحميل بنود القيد الآن. الرجاء إعادة المحاولة.", "رسـالة", MessageBoxButtons.RetryCancel, MessageBoxIcon.Exclamation) = DialogResult.Retry Then
            _qaidQuickLoadFailed = False
            FillGrid(focusedRowIDNumber, ensureFocusedRowVisible)
        End If
    End Sub

    ''' <summary>
    ''' Copies one draft line into the single-line editors. Amounts use n3 and CurrSarf uses n4. A
    ''' project item shows only when a project is set, and zero project IDs show as empty text.
    ''' </summary>
    Private Sub QaidQuickLoadLegacyEditors(line As VelratoQaidLineDraft)
        IDNumber.Text = line.IDNumber.ToString()
        TreeID.Text = line.TreeID.ToString()
        TreeName.Text = line.TreeName
        TreeCostID.Text = line.TreeCostID.ToString()
        TreeCostName.Text = line.TreeCostName
        QaidProjectID.Text = If(line.ProjectID > 0, line.ProjectID.ToString(), "")
        QaidProjectItemID.Text = If(line.ProjectID > 0 AndAlso line.ProjectItemID > 0, line.ProjectItemID.ToString(), "")
        QaidProjectName.Text = line.ProjectName
        GarmetraAmalID.Text = line.GarmetraAmalID.ToString()
        GarmetraAmalName.Text = line.GarmetraAmalName
        GarmetraAmalState.Text = line.GarmetraAmalState.ToString()
        GarmetraAmalHarakaType.SelectedIndex = line.GarmetraAmalHarakaType
        Currma.Text = OBJ.ToDec(line.Currma, "n3")
        Currda.Text = OBJ.ToDec(line.Currda, "n3")
        ma.Text = OBJ.ToDec(line.ma, "n3")
        da.Text = OBJ.ToDec(line.da, "n3")
        CurrID.Text = line.CurrID.ToString()
        CurrSarf.Text = OBJ.ToDec(line.CurrSarf, "n4")
        CurrName.Text = line.CurrName
        Note.Text = line.Note
    End Sub

    Private Sub QaidSmartImport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' BeginInvoke defers the visibility check until the Load handlers have returned.
        BeginInvoke(New MethodInvoker(AddressOf QaidSmartImportApplyVisibility))
    End Sub

    Private Sub QaidSmartImportApplyVisibility()
        If IsDisposed Then Return
        Dim canSmartImport As Boolean = _qaidQuickGridEnabled _
            AndAlso Not BarQaidTaswya _
            AndAlso Not MardodPayShra _
            AndAlso GlobalVariables.FormAccess("ملفات الإكسيل", False)
        ' The permission check runs only for a nonzero User. The button also shows for an open
        ' stored entry with Excel access, so export remains reachable when import is not allowed.
        If canSmartImport AndAlso OBJ.ToDec(User, Nothing) <> 0 Then
            canSmartImport = SilaPermissionEvaluator.CanExecuteResource("accounting.journal", "Create", True)
        End If
        BtnPasteExcel.Visible = canSmartImport OrElse (OBJ.ToDec(QaidID.Text, Nothing) > 0 AndAlso GlobalVariables.FormAccess("ملفات الإكسيل", False))
    End Sub

    Private Sub BtnPasteExcel_Click(sender As Object, e As EventArgs) Handles BtnPasteExcel.Click
        If Not GlobalVariables.FormAccess("ملفات الإكسيل", False) Then Return
        ' Each callback stays Nothing unless it applies: export only for a stored entry, and
        ' document import only when this form may create journal lines.
        Dim exportToSila As Action(Of Form) = Nothing
        If OBJ.ToDec(QaidID.Text, Nothing) > 0 Then
            exportToSila = Sub(owner)
                BtnExportSila_Click(owner, EventArgs.Empty)
            End Sub
        End If
        Dim documentImport As Func(Of FrmSmartImport, Boolean) = Nothing
        Dim canSmartImport As Boolean =
            _qaidQuickGridEnabled AndAlso
            Not BarQaidTaswya AndAlso
            Not MardodPayShra
        If canSmartImport Then
            canSmartImport = OBJ.ToDec(User, Nothing) = 0 OrElse SilaPermissionEvaluator.CanExecuteResource("accounting.journal", "Create", True)
        End If
        If canSmartImport Then
            documentImport = AddressOf PrepareDocumentExcelImport
        End If
        Using dialog As New FrmSmartImport(documentImport, exportToSila)
            dialog.ShowDialog(Me)
        End Using
    End Sub

    Private Function PrepareDocumentExcelImport(dialog As FrmSmartImport) As Boolean
        ' Called back by the import dialog. It repeats the access checks made for the button and
        ' shows a message when the journal Create permission is missing.
        Dim state = New QaidXlsxImportState(Me)
        If Not _qaidQuickGridEnabled OrElse BarQaidTaswya OrElse MardodPayShra OrElse Not ( _
            GlobalVariables.FormAccess("ملفات الإكسيل", False)) Then Return False
        If OBJ.ToDec(User, Nothing) <> 0 AndAlso Not _
                SilaPermissionEvaluator.CanExecuteResource("accounting.journal", "Create", True) Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If Not PrepareShiftForSave() Then Return False
        state.TargetQaidID = 0
        Dim appendDocumentID As Long = 0
        Dim currentQaidID As Long = CLng(OBJ.ToDec(QaidID.Text, Nothing))
        ' Appending is offered only for an editable open entry whose header is still valid. Yes
        ' appends to that entry, No creates new entries per number in the file, and Cancel aborts.
        If currentQaidID > 0 AndAlso QaidQuickCanEdit() AndAlso QaidUserCanEditMovement() Then
            Dim appendError As String = ""
            If QaidQuickRestoreAndValidateHeaderIdentity(appendError, True, "", -1) Then
                Dim answer = XtraMessageBox.Show("أين تُلصق الأسطر؟" & ControlChars.NewLine & _
                    ControlChars.NewLine & "نعم: إلحاقها بالقيد المفتوح رقم " & CStr(currentQaidID) & _
                    "." & ControlChars.NewLine & "لا: إنشاء قيود جديدة (قيد لكل «رقم قيد» في الملف).", _
                    "لصق قيود من إكسل", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If answer = DialogResult.Cancel Then Return False
                If answer = DialogResult.Yes Then
                    state.TargetQaidID = currentQaidID
                    appendDocumentID = QaidLoadedDocumentID()
                End If
            End If
        End If

        Dim validationContext As VelratoQaidLineValidationContext = QaidQuickValidationContext()
        validationContext.CanEdit = True
        ' True only for a new, unsaved entry; the IsQaidFirst and IsQaidLast flags are passed only
        ' in that case.
        Dim canClearOrderHeader As Boolean = currentQaidID = 0
        Dim headerDate As Date = Now.Date
        If DocumentDate.EditValue IsNot Nothing AndAlso Not IsDBNull(DocumentDate.EditValue) AndAlso _
            IsDate(DocumentDate.EditValue) Then headerDate = CDate(DocumentDate.EditValue).Date
        ' The sheet's cost center takes precedence; otherwise the user's row is used, and a failed
        ' conversion gives 0.
        Dim defaultCostCenterID As Long = Sheet_QaidTreeCostID
        If defaultCostCenterID <= 0 AndAlso UserDr IsNot Nothing Then
            Try
                defaultCostCenterID = CLng(OBJ.ToDec(UserDr("TreeCostID"), Nothing))
            Catch
                defaultCostCenterID = 0
            End Try
        End If
        Dim importSettings = New VelratoQaidImportSettings() With {
            .DocumentType = CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)),
            .NumberTableName = Convert.ToString(SelectedTblQaidlNo),
            .DefaultDate = If(canClearOrderHeader OrElse state.TargetQaidID > 0, headerDate, Now.Date),
            .HeaderNote = If(canClearOrderHeader OrElse state.TargetQaidID > 0, QaidNote.Text.Trim(), ""),
            .ValidationContext = validationContext,
            .ShiftID = CLng(OBJ.ToDec(ShiftID.Text, Nothing)),
            .BranchID = SilaDimensionTags.ToId(BranchID.Text),
            .IsQaidFirst = If(canClearOrderHeader, CLng(OBJ.ToDec(IsQaidFirst.EditValue, Nothing)), 0L),
            .IsQaidLast = If(canClearOrderHeader, CLng(OBJ.ToDec(IsQaidLast.Text, Nothing)), 0L),
            .DefaultCostCenterID = defaultCostCenterID,
            .AppendToQaidID = state.TargetQaidID,
            .AppendDocumentID = appendDocumentID,
            .CanCreateAccounts = True,
            .SubLedgerEnabled = SilaSubLedgerSettings.IsEnabled()}
        Dim hostContext = New VelratoImportHostContext() With {
            .FormType_Number = 11,
            .DocumentType_Sheet = importSettings.DocumentType,
            .CanCreateAccounts = True,
            .CanCreateAccountType = AddressOf FrmSearchTree.CanCreateAccountType,
            .AccountTypeRoots = SmartImportAccountTypeRoots(),
            .TreeNumberingMode = CLng(OBJ.ToDec(ProgDr("TreeType"), Nothing)),
            .SysCurrID = CLng(OBJ.ToDec(SysCurrID, Nothing))}
        ' The profile is kept on state, whose HandleImported receives the dialog's results.
        state.Profile = New SilaQaidLinesImportProfile(importSettings)
        dialog.ConfigureDocumentImport(state.Profile, hostContext, AddressOf state.HandleImported)
        Return True
    End Function

    ''' <summary>
    ''' Maps each root account ID configured in TreeDr to its bar name. Missing columns, IDs of zero
    ''' or less and failed conversions are skipped. When two columns hold the same ID, the first one
    ''' in the table keeps it. Returns an empty dictionary when TreeDr is Nothing.
    ''' </summary>
    Friend Shared Function SmartImportAccountTypeRoots() As Dictionary(Of Long, String)
        Dim roots As New Dictionary(Of Long, String)()
        If TreeDr Is Nothing Then Return roots

        Dim rootColumns(,) As String = { _
            {"TreeID_Customer", "BarCustomer"}, _
            {"TreeID_Supplier", "BarSupplier"}, {"TreeID_Employee", "BarEmployee"}, _
            {"TreeID_Masrof", "BarMasrof"}, {"TreeID_Khazena", "BarKhazena"}, _
            {"TreeID_Bank", "BarBank"}, {"TreeID_Mandob", "BarMandob"}, _
            {"TreeID_OtherMaden", "BarOtherMaden"}, {"TreeID_OtherDaen", "BarOtherDaen"}}
        For index = 0 To rootColumns.GetLength(0) - 1
            Dim columnName = rootColumns(index, 0)
            Try
                If Not TreeDr.Table.Columns.Contains(columnName) Then Continue For
                Dim rootID As Long = CLng(OBJ.ToDec(TreeDr(columnName), Nothing))
                If rootID > 0 AndAlso Not roots.ContainsKey(rootID) Then
                    roots.Add(rootID, rootColumns(index, 1))
                End If
            Catch
            End Try
        Next
        Return roots
    End Function

    Private Function ChooseSilaExportPath(defaultName As String, owner As IWin32Window) As String
        Using dialog As New SaveFileDialog()
            dialog.Filter = "Excel (*.xlsx)|*.xlsx"
            ' Splitting on invalid file-name characters and joining with "_" replaces each one;
            ' for example "A/B" gives "A_B.xlsx". Returns Nothing when the dialog is cancelled.
            dialog.FileName = String.Join("_", defaultName.Split(System.IO.Path.GetInvalidFileNameChars())).Trim() & ".xlsx"
            dialog.Title = "تصدير إلى سيلا"
            If dialog.ShowDialog(If(owner, Me)) <> DialogResult.OK Then Return Nothing
            Return dialog.FileName
        End Using
    End Function

    Private Sub ReportSilaExport(path As String, owner As IWin32Window)
        If XtraMessageBox.Show(If(owner, Me), "حُفظ الملف:" & ControlChars.NewLine & path _
            & ControlChars.NewLine & ControlChars.NewLine & "انقله إلى منظومة سيلا الأخرى، ثم افتح المستند هناك واضغط «لصق من إكسل» واختر الملف." _
            & ControlChars.NewLine & "هل تفتح مجلد الملف؟", "تصدير إلى سيلا", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
            ' The /select switch opens Explorer with the saved file highlighted.
            System.Diagnostics.Process.Start("explorer.exe", "/select,""" & path & """")
        End If
    End Sub

    ''' <summary>
    ''' A change of entry ID hides the export button and recomputes import visibility for the new
    ''' entry.
    ''' </summary>
    Private Sub SilaExportVisibility(sender As Object, e As EventArgs) Handles QaidID.TextChanged
        BtnExportSila.Visible = False
        QaidSmartImportApplyVisibility()
    End Sub

#End Region

End Class
