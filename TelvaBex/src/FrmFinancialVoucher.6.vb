' Edits a financial voucher. Categories, cost centers and the main account are picked through
' popup menus and dialogs. Enter moves through the header fields and the lines grid, and the
' voucher is reset or loaded from a draft. Pickers write straight into the focused DataRow of
' _lines or into header editors and then call MarkDirty, so unsaved work is tracked. NewDocument
' and BindDraft hold _loading while they fill editors, so the change handlers stay quiet;
' afterwards they clear _dirty and call ApplyState. ConfirmDiscard guards switching books or
' starting a new voucher, and CurrentPostingMode decides which posting action the user's rights
' allow.
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmFinancialVoucher
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Opens a menu at the mouse with one item per row of _categories. Each item's lambda captures
    ''' its own loop-local treeId and nameOfCat, so clicking it copies that category's account id
    ''' and cleaned name into the given line.
    ''' </summary>
    Private Sub ShowCategoryMenu(ByVal row As DataRow)
        Dim menu As New ContextMenuStrip With {.RightToLeft = RightToLeft.Yes}
        ' A missing or empty category table still shows a menu, holding one disabled entry,
        ' instead of showing nothing.
        If _categories Is Nothing OrElse _categories.Rows.Count = 0 Then
            menu.Items.Add(New ToolStripMenuItem("لا توجد تصنيفات جاهزة بعد") With {.Enabled = False})
        Else
            For Each cat As DataRow In _categories.Rows
                Dim treeId As Long = Convert.ToInt64(cat("TreeID"), CultureInfo.InvariantCulture)
                Dim nameOfCat As String = CleanName(Convert.ToString(cat("TreeName"), CultureInfo.InvariantCulture))
                ' The item caption is CategoryName; the account name it will write appears only as
                ' the tooltip.
                Dim choice As New ToolStripMenuItem(Convert.ToString(cat("CategoryName"), CultureInfo.InvariantCulture)) With {.ToolTipText = nameOfCat}
                AddHandler choice.Click, Sub()
                                             row("TreeID") = treeId
                                             row("TreeName") = nameOfCat
                                             MarkDirty()
                                         End Sub
                menu.Items.Add(choice)
            Next
        End If
        Dim canManage As Boolean
        ' If the rights lookup throws, the user is treated as lacking the right, so the management
        ' entry is hidden instead of the menu failing.
        Try
            canManage = SilaAccountTxnRights.FromCurrentSession().CanManageCategories
        Catch
            canManage = False
        End Try
        If canManage Then
            menu.Items.Add(New ToolStripSeparator())
            Dim manage As New ToolStripMenuItem("تعريف التصنيفات...")
            AddHandler manage.Click, AddressOf ManageCategories
            menu.Items.Add(manage)
        End If
        ' Focus goes back to the classification editor. Dispose is posted through BeginInvoke, so
        ' the menu is not destroyed while it is still raising its own Closed event.
        AddHandler menu.Closed, Sub(s, ev)
                                    ClassificationEditor.FocusNormal()
                                    BeginInvoke(New MethodInvoker(AddressOf menu.Dispose))
                                End Sub
        menu.Show(MousePosition)
    End Sub

    Private Sub RepoCostButton(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles RepoCost.ButtonClick
        Dim row As DataRow = FocusedLine()
        If row Is Nothing OrElse Not CanEditDocument() Then Return
        ' The open cell editor is closed before the row is written, so its pending value cannot
        ' overwrite the picked cost center afterwards.
        LinesView.CloseEditor()
        ' The right-hand button clears the cost center; any other button opens the picker.
        If e.Button.Kind = ButtonPredefines.Right Then
            ' Id 0 with an empty name is the "no cost center" state, which CostNameOf also maps to
            ' "".
            row("TreeCostID") = 0L
            row("CostName") = ""
            MarkDirty()
            Return
        End If
        Dim picked As KeyValuePair(Of Long, String) = PickCostCenter()
        ' A key of 0 means the dialog was closed without a choice, so the row and the dirty flag
        ' stay untouched.
        If picked.Key <> 0 Then
            row("TreeCostID") = picked.Key
            row("CostName") = picked.Value
            MarkDirty()
        End If
    End Sub

    ''' <summary>
    ''' Shows the cost-center tree modally. It returns (0, "") when nothing was returned, otherwise
    ''' the id and the cleaned name. Callers treat key 0 as no choice.
    ''' </summary>
    Private Function PickCostCenter() As KeyValuePair(Of Long, String)
        Using pick As New FrmTreeCost
            pick.FormBorderStyle = FormBorderStyle.FixedToolWindow
            pick.ShowDialog(Me)
            If pick.ReturnedNo = 0 Then Return New KeyValuePair(Of Long, String)(0, "")
            Return New KeyValuePair(Of Long, String)(pick.ReturnedNo, CleanName(Convert.ToString(pick.ReturnedName, CultureInfo.InvariantCulture)))
        End Using
    End Function

    '''<summary>Enter in the grid: if the focused cell is still being edited, Enter only commits
    '''that edit; otherwise it advances to the next editable column, or from the last column
    '''to the first editable column of the next line. True = Enter was consumed.</summary>
    Friend Function HandleGridEnter() As Boolean
        ' Returning False lets the grid handle Enter normally when the voucher cannot be edited.
        If Not CanEditDocument() Then Return False
        '-- first press: just commit the open editor, leaving the focus on the cell
        If LinesView.ActiveEditor IsNot Nothing Then
            ' If PostEditor rejects the value, the editor stays open on the cell, but Enter is
            ' still reported as consumed.
            If LinesView.PostEditor() Then LinesView.CloseEditor()
            Return True
        End If
        ' The row is committed before the checks below, so IsBlankLine and LongOf see the values
        ' just typed.
        LinesView.CloseEditor()
        LinesView.UpdateCurrentRow()
        Dim row As DataRow = FocusedLine()
        Dim column As GridColumn = LinesView.FocusedColumn
        ' With no focused line or column, focus jumps to the first blank line, if any, at its
        ' first editable column.
        If row Is Nothing OrElse column Is Nothing Then
            Dim blank As DataRow = UserLines().FirstOrDefault(Function(r) IsBlankLine(r))
            If blank IsNot Nothing Then FocusLine(blank, FirstEditableColumn())
            Return True
        End If
        ' On the account column, a line with no account id and no positive PendingPartyID opens
        ' the account picker instead of moving on; focus advances only if the pick succeeds.
        If column.FieldName = "TreeName" AndAlso LongOf(row, "TreeID") = 0 AndAlso LongOf(row, "PendingPartyID") <= 0 Then
            '-- name typed but no account chosen yet
            If PickLineAccount(row, Nothing) Then FocusLine(row, NextEditableColumn(column))
            Return True
        End If
        Dim nextColumn As GridColumn = NextEditableColumn(column)
        If nextColumn IsNot Nothing Then
            FocusLine(row, nextColumn)
            Return True
        End If
        '-- last column of a line
        If IsBlankLine(row) Then Return True
        ' After EnsureTrailingBlankLine, focus moves to the line that follows the row in
        ' UserLines, if there is one. Example: a row at index 1 of three lines moves to index 2;
        ' if the row is still last, focus stays.
        EnsureTrailingBlankLine()
        Dim lines As List(Of DataRow) = UserLines()
        Dim index As Integer = lines.IndexOf(row)
        If index >= 0 AndAlso index + 1 < lines.Count Then
            FocusLine(lines(index + 1), FirstEditableColumn())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only visible, editable columns count, ordered by VisibleIndex, so navigation follows the
    ''' on-screen order, not the Columns collection order.
    ''' </summary>
    Private Function EditableColumns() As List(Of GridColumn)
        Return LinesView.Columns.Cast(Of GridColumn)().Where(Function(c) c.Visible AndAlso c.OptionsColumn.AllowEdit).OrderBy(Function(c) c.VisibleIndex).ToList()
    End Function

    Private Function FirstEditableColumn() As GridColumn
        Return EditableColumns().FirstOrDefault()
    End Function

    ''' <summary>
    ''' Returns the first editable column to the right, or Nothing at the end. Example: editable
    ''' VisibleIndex 0, 2, 5 with focus on 2 gives 5; on 5 gives Nothing, which HandleGridEnter
    ''' treats as the end of the line.
    ''' </summary>
    Private Function NextEditableColumn(ByVal column As GridColumn) As GridColumn
        If column Is Nothing Then Return FirstEditableColumn()
        Return EditableColumns().FirstOrDefault(Function(c) c.VisibleIndex > column.VisibleIndex)
    End Function

    Private Sub FocusLine(ByVal row As DataRow, ByVal column As GridColumn)
        If row Is Nothing Then Return
        ' The grid row is found by the line's Seq value, so the right handle is found whatever the
        ' grid's row order. If no grid row matches, focus is left unchanged.
        Dim ri As Integer = LinesView.LocateByValue("Seq", row("Seq"))
        If ri < 0 Then Return
        LinesView.FocusedRowHandle = ri
        LinesView.MakeRowVisible(ri)
        If column IsNot Nothing Then
            LinesView.FocusedColumn = column
            ' The account and cost name columns are filled through pickers, so their editor is not
            ' opened automatically.
            If column.FieldName <> "TreeName" AndAlso column.FieldName <> "CostName" Then
                LinesView.ShowEditor()
            End If
        End If
    End Sub

    Private Function DeleteFocusedLine() As Boolean
        Dim row As DataRow = FocusedLine()
        ' Returns False, and does nothing, for a missing, blank or read-only line, letting the
        ' caller treat the key some other way.
        If row Is Nothing OrElse Not CanEditDocument() OrElse IsBlankLine(row) Then Return False
        LinesView.CloseEditor()
        ' The row leaves the lines table at once; the status text states that the deletion is not
        ' saved until the save action.
        _lines.Rows.Remove(row)
        MarkDirty()
        StatusLabel.Text = "حُذف السطر من السند (لا يُحفظ الحذف حتى " & SaveActionWord() & ")."
        Return True
    End Function

    Private Sub MainAccountButton(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles MainAccountEditor.ButtonClick
        ' When the book setting read for this key is positive, the main account cannot be changed
        ' from here.
        If Not CanEditDocument() OrElse BookAccountSetting("EsalTreeID_ma") > 0 Then Return
        If e.Button.Kind = ButtonPredefines.Right Then
            SetMainAccount(0, "")
            Return
        End If
        Using frm As New FrmSearchTree
            frm.SubLedgerRole = VelratoSubLedgerPickRole.General
            frm.RequireLeafAccount = True
            frm.ChildOnly = True
            ' The same context key is used to prepare the search and to remember it afterwards.
            Dim contextKey As String = AccountSearchContext(True)
            PrepareAccountSearch(frm, True, contextKey, Nothing)
            frm.ShowDialog(Me)
            ' Stops if RememberAccountSearch returns False, or if the voucher became non-editable
            ' while the dialog was open.
            If Not RememberAccountSearch(frm, True, contextKey) OrElse Not CanEditDocument() Then Return
            If frm.TreeID = 0 Then Return
            SetMainAccount(frm.TreeID, CleanName(frm.TreeName))
        End Using
    End Sub

    '''<summary>Sets the «الحساب الرئيسي» account and its number, then marks the voucher changed.</summary>
    Friend Sub SetMainAccount(ByVal treeId As Long, ByVal treeName As String)
        ' A non-positive id leaves the id box empty.
        MainAccountIdEditor.Text = If(treeId > 0, treeId.ToString(CultureInfo.InvariantCulture), "")
        MainAccountEditor.Text = treeName
        ' This check only warns through the status bar; the main account stays set and the
        ' matching line is not removed.
        If treeId > 0 AndAlso UserLines().Any(Function(r) LongOf(r, "TreeID") = treeId) Then
            StatusLabel.Text = "«" & treeName & "» مكتوب في أحد السطور؛ لا يُكتب سطر على «الحساب الرئيسي» نفسه، فاحذف ذلك السطر."
        End If
        MarkDirty()
        ' Movements are reloaded only when their tab is showing.
        If Tabs.SelectedTabPage Is PageMovements Then ReloadMovements()
    End Sub

    ''' <summary>
    ''' Header-level counterpart of RepoCostButton: the same clear and pick rules, written to the
    ''' header editors instead of a line.
    ''' </summary>
    Private Sub CostButton(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles CostEditor.ButtonClick
        If Not CanEditDocument() Then Return
        If e.Button.Kind = ButtonPredefines.Right Then
            CostIdEditor.Text = ""
            CostEditor.Text = ""
            MarkDirty()
            Return
        End If
        Dim picked As KeyValuePair(Of Long, String) = PickCostCenter()
        If picked.Key <> 0 Then
            CostIdEditor.Text = picked.Key.ToString(CultureInfo.InvariantCulture)
            CostEditor.Text = picked.Value
            MarkDirty()
        End If
    End Sub

    Private Sub HeaderValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DateEditor.EditValueChanged, CurrencyEditor.EditValueChanged, ReminderDate.EditValueChanged, ReminderTime.EditValueChanged, ReminderNote.EditValueChanged
        ' Changes made while loading or before the form is ready do not mark the voucher changed.
        If _loading OrElse Not _ready Then Return
        MarkDirty()
    End Sub

    Private Sub ExplanationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NoteEditor.EditValueChanged, NoteEditor.TextChanged
        ' The explanation is copied to the lines even before _ready; only the dirty mark waits for
        ' _ready. Both events are handled, so text is applied while it is being typed.
        If _loading Then Return
        ApplyExplanationToLines()
        If _ready Then MarkDirty()
    End Sub

    ''' <summary>
    ''' Returns False when it does not handle Enter, including when a popup is open, so Enter then
    ''' goes to the control.
    ''' </summary>
    Private Function HandleHeaderEnter() As Boolean
        '-- follow the header tab order: explanation → reminder date → time → note → detail lines
        If NoteEditor.ContainsFocus Then
            ReminderDate.Focus()
            Return True
        End If
        If ReminderDate.ContainsFocus Then
            If ReminderDate.IsPopupOpen Then Return False
            ReminderTime.Focus()
            Return True
        End If
        If ReminderTime.ContainsFocus Then
            ReminderNote.Focus()
            Return True
        End If
        If ReminderNote.ContainsFocus Then
            If ReminderNote.IsPopupOpen Then Return False
            LinesGrid.Focus()
            ' The last header field hands focus to the grid and reuses the grid's Enter logic.
            Return HandleGridEnter()
        End If
        Return False
    End Function

    Private Sub BookChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BookEditor.EditValueChanged
        ' Once the voucher has been saved (_txnId > 0), a book change does not re-apply the book
        ' account.
        If _loading OrElse Not _ready OrElse _txnId > 0 Then Return
        ApplyBookAccount()
        ApplyState()
        NoticeOtherBranchBook()
    End Sub

    Private Sub ChooseBookFromTitle(ByVal sender As Object, ByVal e As EventArgs) Handles HeaderLabel.DoubleClick, BookLabel.DoubleClick
        ' ConfirmDiscard may auto-save or ask before the current voucher is abandoned.
        If _busy OrElse Not ConfirmDiscard() Then Return
        Try
            Dim found As DataTable = VelratoFinancialTxnService.LoadBooks(ConnectionString, CurrentUserNo, SessionBranchId)
            ' The allowed book ids are used both to build the dialog's IN list and to validate the
            ' id the dialog returns.
            Dim books As List(Of Long) = found.Rows.Cast(Of DataRow)().Select(Function(row) Convert.ToInt64(row("SheetID"), CultureInfo.InvariantCulture)).ToList()
            If books.Count = 0 Then
                ShowRefusal("لا توجد دفاتر سندات مالية مسموحة لك؛ راجع دفاترك وصلاحياتك.")
                Return
            End If
            Dim pickedBook As Long
            ' With one allowed book, it is chosen without showing the dialog.
            If books.Count = 1 Then
                pickedBook = books(0)
            Else
                Using book As New FrmSearch
                    ' The IN list holds only the Long ids from LoadBooks, formatted with the
                    ' invariant culture. The order prefix is added only when BookOrderKey returns
                    ' something other than "0".
                    book.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, ISNULL(TblNoName,N'') AS Col5 FROM TblSheet WHERE SheetID IN (" & String.Join(",", books.Select(Function(id) id.ToString(CultureInfo.InvariantCulture))) & ") ORDER BY " &
                                  If(VelratoBranchScope.BookOrderKey("BranchID") <> "0", VelratoBranchScope.BookOrderKey("BranchID") & ", ", "") & "SheetID"
                    book.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                    book.Text = "الـرجـاء إخـتـيـار دفـتـر"
                    book.Height = 400
                    book.ShowDialog(Me)
                    pickedBook = book.ReturnedNo
                End Using
                ' A cancelled pick (<= 0), or an id outside the allowed list, leaves everything as
                ' it was.
                If pickedBook <= 0 OrElse Not books.Contains(pickedBook) Then Return
            End If
            ' _loading stays set while the book editor is changed, so BookChanged and
            ' HeaderValueChanged ignore it. It is cleared before NewDocument, which sets the flag
            ' itself, and cleared again in Finally if an exception occurs.
            _loading = True
            SetBooks(found)
            BookEditor.EditValue = pickedBook
            DocumentType_Sheet = pickedBook
            SelectedFinancialTxnID = 0
            ReminderTarget = Nothing
            _reminderReadRecorded = False
            _loading = False
            NewDocument()
        Catch ex As Exception
            ShowError(ex)
        Finally
            _loading = False
        End Try
    End Sub

    Private Sub OpenJournalFromNumber(ByVal sender As Object, ByVal e As EventArgs) Handles QaidNumberEditor.DoubleClick
        OpenLinkedJournal(Nothing, Nothing)
    End Sub

    Private Sub NewDocument()
        '-- flush any pending classification, then reset it to normal for the new document
        ClassificationEditor.FlushPending()
        ' The level is reset only after the pending classification is flushed.
        ClassificationEditor.Level = SilaDocumentClassificationLevel.Normal
        _loading = True
        Try
            _txnId = 0
            _qaidId = 0
            _isPending = True
            _isLocked = False
            _isDeleted = False
            ' Clearing _saveToken also happens in BindDraft, whenever another voucher is shown.
            _saveToken = Guid.Empty
            FinancialTxnIdEditor.Text = ""
            DocumentNoEditor.Text = ""
            DateEditor.EditValue = Date.Today
            MainAccountIdEditor.Text = ""
            MainAccountEditor.Text = ""
            CostIdEditor.Text = ""
            CostEditor.Text = ""
            ' The currency defaults to the base currency when one is known; otherwise it is left
            ' empty.
            CurrencyEditor.EditValue = If(_baseCurrencyId > 0, CObj(_baseCurrencyId), Nothing)
            NoteEditor.Text = ""
            _explanation = ""
            ReminderDate.EditValue = Nothing
            ReminderTime.EditValue = Nothing
            ReminderNote.EditValue = ""
            _lines.Rows.Clear()
            ' The dirty flag is cleared explicitly because these assignments happened under
            ' _loading.
            _dirty = False
        Finally
            _loading = False
        End Try
        ' ApplyState runs for the cleared voucher and again after ApplyBookAccount, so the editors
        ' reflect whatever account the book supplies.
        ApplyState()
        ApplyBookAccount()
        ApplyState()
        If SelectedSheetId() > 0 Then
            ' The hint names the save action; its ending depends on whether the user holds the
            ' Approve right.
            StatusLabel.Text = "سند جديد في دفتر «" & SelectedSheetName() & "»: اختر «الحساب الرئيسي» ثم اكتب السطور؛ " & SaveActionWord() & If(Rights.Approve, " يحفظ السند ويرحّله.", " يحفظ السند معلّقًا.")
        End If
        NoticeOtherBranchBook()
        MovementsGrid.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Returns False, with a status message, when Load returns Nothing for this book and id;
    ''' otherwise it binds the draft and returns True.
    ''' </summary>
    Friend Function LoadDocument(ByVal financialTxnId As Long) As Boolean
        Dim draft As SilaFinancialTxnDraft = VelratoFinancialTxnService.Load(ConnectionString, SelectedSheetId(), financialTxnId)
        If draft Is Nothing Then
            StatusLabel.Text = "السند غير موجود في هذا الدفتر أو ليست لديك صلاحية فتحه."
            Return False
        End If
        BindDraft(draft)
        ' The status follows a fixed priority: deleted, then locked, then pending, then approved.
        StatusLabel.Text = "«سند مالي» رقم " & draft.DocumentNo & ": " & If(draft.IsDeleted, "محذوف.", If(draft.IsLocked, "مقفل؛ لا يُعدَّل ولا يُحذف.", If(draft.IsPending, "معلّق؛ لا أثر له على الأرصدة بعد.", "معتمد؛ قيده مرحّل في الأرصدة.")))
        NoticeOtherBranchBook()
        If Tabs.SelectedTabPage Is PageMovements Then ReloadMovements()
        AcknowledgeReminder()
        Return True
    End Function

    ''' <summary>
    ''' Marks the reminder read at most once, and only when it points at this very voucher: same
    ''' source kind, action type, saved id and book.
    ''' </summary>
    Private Sub AcknowledgeReminder()
        Dim target As VelratoReminderItem = ReminderTarget
        If _reminderReadRecorded OrElse target Is Nothing OrElse target.ReminderID <= 0 OrElse
           target.SourceKind <> "DocFinancialTxn" OrElse
           Not String.Equals(target.ActionType, "financialtxn", StringComparison.OrdinalIgnoreCase) OrElse
           _txnId <= 0 OrElse _txnId <> target.SourceID OrElse SelectedSheetId() <> target.SheetID Then Return
        Try
            ' Failures are swallowed, so opening the voucher never fails because of the reminder.
            ' The flag stays False, so a later load tries again.
            If SilaReminderService.MarkRead(ConnectionString, target) Then
                _reminderReadRecorded = True
                RaiseEvent ReminderReadAcknowledged(target)
            End If
        Catch
        End Try
    End Sub

    Friend Sub BindDraft(ByVal draft As SilaFinancialTxnDraft)
        ClassificationEditor.FlushPending()
        _loading = True
        Try
            _txnId = draft.FinancialTxnID
            _qaidId = draft.QaidID
            _isPending = draft.IsPending
            _isLocked = draft.IsLocked
            _isDeleted = draft.IsDeleted
            _saveToken = Guid.Empty
            FinancialTxnIdEditor.Text = _txnId.ToString(CultureInfo.InvariantCulture)
            DocumentNoEditor.Text = draft.DocumentNo
            DateEditor.EditValue = draft.DocumentDate
            MainAccountIdEditor.Text = If(draft.HeaderTreeID > 0, draft.HeaderTreeID.ToString(CultureInfo.InvariantCulture), "")
            MainAccountEditor.Text = CleanName(draft.HeaderTreeName)
            CostIdEditor.Text = If(draft.HeaderTreeCostID > 0, draft.HeaderTreeCostID.ToString(CultureInfo.InvariantCulture), "")
            CostEditor.Text = CostNameOf(draft.HeaderTreeCostID)
            CurrencyEditor.EditValue = If(draft.CurrID > 0, CObj(draft.CurrID), If(_baseCurrencyId > 0, CObj(_baseCurrencyId), Nothing))
            NoteEditor.Text = draft.Note
            ' A null classification becomes the enum's default value.
            ClassificationEditor.Level = draft.DocumentClassification.GetValueOrDefault()
            _explanation = CleanName(draft.Note)
            ReminderDate.EditValue = If(draft.ReminderDate.HasValue, CObj(draft.ReminderDate.Value), Nothing)
            ' The stored time of day is added to today's date, because the time editor holds a
            ' full date.
            ReminderTime.EditValue = If(draft.ReminderTime.HasValue, CObj(Date.Today.Add(draft.ReminderTime.Value)), Nothing)
            ReminderNote.EditValue = If(draft.ReminderNote, "")
            _lines.Rows.Clear()
            For Each line As SilaFinancialTxnLine In draft.Lines
                Dim row As DataRow = NewLine()
                row("TreeID") = line.TreeID
                row("TreeName") = CleanName(line.TreeName)
                ' Debit and credit become one signed amount; zero is stored as DBNull, so the cell
                ' shows empty.
                Dim signed As Decimal = SignedAmountOf(line.Debit, line.Credit)
                row("Amount") = If(signed <> 0, CObj(signed), DBNull.Value)
                row("TreeCostID") = line.TreeCostID
                row("CostName") = CostNameOf(line.TreeCostID)
                row("ProjectID") = line.ProjectID
                row("ProjectItemID") = line.ProjectItemID
                row("Note") = line.Note
            Next
            _dirty = False
        Finally
            _loading = False
        End Try
        ApplyState()
    End Sub

    ''' <summary>
    ''' Returns "" for ids &lt;= 0. An id missing from _costNames falls back to its own digits; for
    ''' example, 7 gives "7".
    ''' </summary>
    Private Function CostNameOf(ByVal costId As Long) As String
        If costId <= 0 Then Return ""
        Dim name As String = Nothing
        Return If(_costNames.TryGetValue(costId, name), name, costId.ToString(CultureInfo.InvariantCulture))
    End Function

    Private Function ConfirmDiscard() As Boolean
        ' A voucher with no unsaved changes can be left without asking.
        If Not _dirty Then Return True
        CommitEditorQuietly()
        ' Pending cell edits are committed first; a successful auto-save then allows leaving.
        If _dirty AndAlso AutoSave() Then Return True
        ' If the commit or the save attempt cleared the dirty flag, no question is asked.
        ' Otherwise the user decides, and only Yes allows leaving.
        If Not _dirty Then Return True
        Return XtraMessageBox.Show(Me, "التعديلات التي لم تحفظها في هذا السند ستضيع. هل تتابع؟",
                                   Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
    End Function

    Private Sub NewClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnNew.Click
        If _busy OrElse Not ConfirmDiscard() Then Return
        NewDocument()
        MainAccountEditor.Focus()
    End Sub

    ''' <summary>
    ''' For a new voucher, Create is required, and Approve upgrades it to Approve. A pending voucher
    ''' gets Approve or, with EditDraft, Save, unless it is locked. An approved voucher only
    ''' offers Unapprove, given Cancel. With no book or a deleted voucher, nothing is offered.
    ''' </summary>
    Private Function CurrentPostingMode() As PostingMode
        ' Example: a new voucher with Create but not Approve gives Save. A pending, locked voucher
        ' gives None whatever the rights.
        If SelectedSheetId() <= 0 OrElse _isDeleted Then Return PostingMode.None
        If _txnId <= 0 Then Return If(Rights.Create, If(Rights.Approve, PostingMode.Approve, PostingMode.Save), PostingMode.None)
        If _isPending Then
            If _isLocked Then Return PostingMode.None
            Return If(Rights.Approve, PostingMode.Approve, If(Rights.EditDraft, PostingMode.Save, PostingMode.None))
        End If
        Return If(Rights.Cancel, PostingMode.Unapprove, PostingMode.None)
    End Function

    ''' <summary>
    ''' The word matches CurrentPostingMode: users with the Approve right see the approve wording.
    ''' </summary>
    Private Function SaveActionWord() As String
        If Not Rights.Approve Then Return "«حفظ المستند»"
        Return "«اعتماد المستند»"
    End Function

End Class
