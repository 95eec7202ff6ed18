' Runs the quick-entry journal grid of this form: it keeps the debit and credit totals and the
' currency columns in step with the lines, hands column order, defaults and print widths to a
' VelratoReportColumnPlan, drives keyboard movement and line saving, moves Enter through the
' header fields and colours unsaved draft rows. A cell edit goes through
' QaidQuickHandleCellValueChanged, which normalizes the line and calls QaidQuickRefreshTotals, and
' that in turn sets HasCurr and re-lays the currency columns. The shared state is _qaidQuickBook
' (the line list), _qaidQuickGridEnabled (which turns most of this off), _columnPlan,
' _qaidQuickInternalChange and the cached _qaidMultiCurrencyCompany flag.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm
#Region "Quick currency and column layout"
    ''' <summary>
    ''' Adds up ma as the debit total and da as the credit total over the non-null lines, passes
    ''' both to CaptureQaidOutputTotals and shows them with "n3" formatting. For example, lines with
    ''' ma 100 and 50 and a third with da 150 show 150 on both sides.
    ''' </summary>
    Private Sub QaidQuickRefreshTotals()
        If _qaidQuickBook Is Nothing Then Return
        Dim debitTotal = Aggregate line In _qaidQuickBook.Lines Where line IsNot Nothing Into Sum(line.ma)
        Dim creditTotal = Aggregate line In _qaidQuickBook.Lines Where line IsNot Nothing Into Sum(line.da)
        CaptureQaidOutputTotals(debitTotal, creditTotal)
        SumMa.Text = CStr(TelvaBexModule.OBJ.ToDec(debitTotal, "n3"))
        SumDa.Text = CStr(TelvaBexModule.OBJ.ToDec(creditTotal, "n3"))
        ' HasCurr has to be set before the column layout below runs, because
        ' QaidQuickCurrencyColumnsNeeded checks it first. A CurrID of zero or less counts as no
        ' currency, and so does the system currency.
        HasCurr = _qaidQuickBook.Lines.Any(Function(line) line IsNot Nothing AndAlso line.CurrID > 0 AndAlso line.CurrID <> CLng(TelvaBexModule.OBJ.ToDec(SysCurrID, Nothing)))
        QaidQuickApplyCurrencyColumns()
    End Sub
    ''' <summary>
    ''' The currency name column is always shown, while the rate column (colCurrSarf) is shown only
    ''' in multi-currency mode. Each of the two is editable or read-only as QaidQuickCanEditColumn
    ''' decides, and ReadOnly is kept as the opposite of AllowEdit.
    ''' </summary>
    Private Sub QaidQuickApplyCurrencyColumns()
        If Not _qaidQuickGridEnabled Then Return
        Dim currencyNeeded = QaidQuickCurrencyColumnsNeeded()
        Dim currencyPickerNeeded = QaidQuickMultiCurrency()
        colCurrName.Visible = True
        colCurrSarf.Visible = currencyPickerNeeded
        For Each column In {colCurrName, colCurrSarf}
            Dim allowEdit = QaidQuickCanEditColumn(column)
            column.OptionsColumn.AllowEdit = allowEdit
            column.OptionsColumn.ReadOnly = Not allowEdit
        Next
        ' The ma/da columns appear only when a foreign currency is in play, and their captions
        ' then carry the system currency name.
        colma.Visible = currencyNeeded
        colda.Visible = currencyNeeded
        If currencyNeeded Then
            colma.Caption = "مدين - " & SysCurrName
            colda.Caption = "دائن - " & SysCurrName
        End If
        ' The plan reorders the columns first, because ApplyOrder would otherwise overwrite the
        ' currency positions set next.
        If _columnPlan IsNot Nothing Then _columnPlan.ApplyOrder()
        ' Places the currency name right after the party column if it is visible, otherwise after
        ' the account column. With that column at index 2, the currency name goes to 3 and the
        ' rate to 4.
        Dim textColumn = If(colPartyName.Visible, colPartyName, colTreeName)
        If textColumn.Visible AndAlso textColumn.VisibleIndex >= 0 Then
            colCurrName.VisibleIndex = textColumn.VisibleIndex + 1
            If colCurrSarf.Visible Then colCurrSarf.VisibleIndex = colCurrName.VisibleIndex + 1
        End If
    End Sub
    ''' <summary>
    ''' A set system multi-currency flag wins. If reading the flag throws, the error is swallowed
    ''' and the answer comes from the company currency count or from the needs of this journal.
    ''' </summary>
    Friend Function QaidQuickMultiCurrency() As Boolean
        Try
            If CBool(TelvaBexModule.IsSysMultiCurr) Then Return True
        Catch
        End Try
        Return QaidCompanyHasSeveralCurrencies() OrElse QaidQuickCurrencyColumnsNeeded()
    End Function
    ''' <summary>
    ''' True when a line already uses a foreign currency (HasCurr), or when the default currency is
    ''' positive and differs from the system currency. Any conversion error gives False.
    ''' </summary>
    Friend Function QaidQuickCurrencyColumnsNeeded() As Boolean
        If CBool(HasCurr) Then Return True
        Try
            Return QaidQuickDefaultCurrencyID() > 0 AndAlso QaidQuickDefaultCurrencyID() <> CLng(TelvaBexModule.OBJ.ToDec(SysCurrID, Nothing))
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' _qaidMultiCurrencyCompany caches the answer, with a negative value meaning not yet queried.
    ''' The query counts currencies whose Del flag is not 1, and more than one gives 1. A failed
    ''' query stores 0, so it is not tried again for this form.
    ''' </summary>
    Private Function QaidCompanyHasSeveralCurrencies() As Boolean
        If _qaidMultiCurrencyCompany < 0 Then
            Try
                _qaidMultiCurrencyCompany = If(TelvaBexModule.OBJ.ToDec(OBJ.GetValue("SELECT COUNT(1) AS C FROM TblCurrency WHERE ISNULL(Del,0)<>1", "C"), Nothing) > 1D, 1, 0)
            Catch
                _qaidMultiCurrencyCompany = 0
            End Try
        End If
        Return _qaidMultiCurrencyCompany = 1
    End Function
#End Region
#Region "Quick column order and responsive defaults"
    ''' <summary>
    ''' The left-to-right order that the column plan applies; colTreeParentName is not in it.
    ''' </summary>
    Private Function QaidColumnOrder() As GridColumn()
        Return {colGridIndex, colTreeName, colPartyName, colCurrName, colCurrSarf, colCurrma, colCurrda, colma, colda, colNote, colLineDate, colTreeCostName, colGarmetraAmalName, colGarmetraAmalHarakaType, colProjectName, colProjectItemName, colLineOptions}
    End Function
    ''' <summary>
    ''' Defaults callback for the column plan. It sets fixed widths for the index and amount columns
    ''' and only widens the account column to at least 260 and the cost column to at least 130,
    ''' never narrowing them. Dimension columns are shown according to availability and the project
    ''' settings.
    ''' </summary>
    Private Sub QaidColumnDefaultsForOldLayout()
        For Each column In {colGridIndex, colTreeName, colCurrma, colCurrda, colNote}
            column.Visible = True
        Next
        colGridIndex.Width = 40
        If colTreeName.Width < 260 Then colTreeName.Width = 260
        colCurrma.Width = 110
        colCurrda.Width = 110
        If colTreeCostName.Width < 130 Then colTreeCostName.Width = 130
        colTreeParentName.Visible = False
        colGarmetraAmalName.Visible = QaidColumnAvailable(colGarmetraAmalName)
        colGarmetraAmalHarakaType.Visible = False
        colTreeCostName.Visible = QaidColumnAvailable(colTreeCostName)
        colProjectName.Visible = SilaDimensionUi.ProjectsEnabled()
        ' Project items need projects enabled, items ready and no active sub-ledger layout.
        colProjectItemName.Visible = SilaDimensionUi.ProjectsEnabled() AndAlso SilaDimensionUi.ProjectItemsReady() AndAlso Not QaidSubLedgerLayoutActive()
        ' The options column needs the quick grid and is hidden while BarQaidTaswya is set.
        colLineOptions.Visible = _qaidQuickGridEnabled AndAlso Not BarQaidTaswya
    End Sub
    ''' <summary>
    ''' Enforce callback for the column plan, applied on top of any saved layout. It can only hide
    ''' dimension columns and never shows them, and it hides the party column outside the sub-ledger
    ''' layout. It ends by re-laying the currency columns so that their visibility overrides the
    ''' saved state.
    ''' </summary>
    Private Sub QaidColumnEnforce()
        colTreeParentName.Visible = False
        For Each column In {colTreeCostName, colGarmetraAmalName, colGarmetraAmalHarakaType, colProjectName, colProjectItemName}
            If Not QaidColumnAvailable(column) Then column.Visible = False
        Next
        If Not QaidSubLedgerLayoutActive() Then colPartyName.Visible = False
        colLineOptions.Visible = _qaidQuickGridEnabled AndAlso Not BarQaidTaswya
        QaidQuickApplyCurrencyColumns()
    End Sub
    ''' <summary>
    ''' Relative print widths for the plan. The account and note columns share
    ''' QaidSettlementBoxHeight as their weight, and columns not listed get 90.
    ''' </summary>
    Private Function QaidColumnPrintWeight(column As GridColumn) As Integer
        If column Is colGridIndex Then Return 30
        If column Is colTreeName Then Return QaidSettlementBoxHeight
        If column Is colPartyName Then Return 150
        If column Is colNote Then Return QaidSettlementBoxHeight
        If column Is colCurrma OrElse column Is colCurrda OrElse column Is colma OrElse column Is colda Then Return 80
        If column Is colCurrName Then Return 80
        If column Is colCurrSarf Then Return 60
        If column Is colTreeCostName Then Return 110
        If column Is colProjectName OrElse column Is colProjectItemName Then Return 120
        Return 90
    End Function
    ''' <summary>
    ''' Attaches at most once, and only when the quick grid is enabled. The options column is marked
    ''' non-printable before the plan is built.
    ''' </summary>
    Friend Sub QaidAttachColumnPlan()
        If _columnPlan IsNot Nothing OrElse Not _qaidQuickGridEnabled Then Return
        colLineOptions.OptionsColumn.Printable = DefaultBoolean.False
        _columnPlan = VelratoReportColumnPlan.Attach(
            Me, GridView1, QaidColumnsVersion, AddressOf QaidColumnOrder,
            AddressOf QaidColumnDefaultsForOldLayout, AddressOf QaidColumnEnforce, AddressOf QaidColumnPrintWeight)
    End Sub
    Friend ReadOnly Property QaidColumnPlan As VelratoReportColumnPlan
        Get
            Return _columnPlan
        End Get
    End Property
#End Region
#Region "Quick cell navigation"
    ''' <summary>
    ''' Rebuilt on every call so that it follows the current visibility and editability, sorted by
    ''' QaidQuickFlowRank rather than by grid position.
    ''' </summary>
    Private Function QaidQuickEditableColumns() As List(Of GridColumn)
        Return GridView1.Columns.Cast(Of GridColumn).Where(Function(column) column.VisibleIndex >= 0 AndAlso QaidQuickCanEditColumn(column)).OrderBy(AddressOf QaidQuickFlowRank).ToList()
    End Function
    Private Function QaidQuickNextColumn(column As GridColumn) As GridColumn
        Dim columns = QaidQuickEditableColumns()
        Dim index = columns.IndexOf(column)
        ' Nothing means the column is the last editable one or is not in the list, and the Enter
        ' handler reads that as completing the line.
        Return If(index < 0 OrElse index + 1 >= columns.Count, Nothing, columns(index + 1))
    End Function
    Private Sub QaidQuickMoveToNewEntry()
        If Not QaidQuickCanEdit() Then Return
        ' Makes sure an empty draft line exists before focusing its first editable column.
        Dim targetLine = QaidQuickEnsureEntryDraft()
        QaidQuickFocusLine(targetLine, QaidQuickFirstEditableColumn(), True)
    End Sub
    ''' <summary>
    ''' Returns True when the key was consumed. While a validation message is showing, or the entry
    ''' state is neither Idle nor Editing, every key is swallowed so input cannot slip in during a
    ''' save.
    ''' </summary>
    Friend Function QaidQuickHandleKeyDown(e As System.Windows.Forms.KeyEventArgs) As Boolean
        If Not _qaidQuickGridEnabled OrElse e Is Nothing OrElse e.Handled Then Return False
        If Not QaidQuickCanEdit() Then Return False
        If _qaidQuickShowingValidation OrElse (_qaidQuickState.State <> VelratoQaidEntryState.Idle AndAlso _qaidQuickState.State <> VelratoQaidEntryState.Editing) Then
            e.Handled = True
            e.SuppressKeyPress = True
            Return True
        End If
        If e.Alt AndAlso (e.KeyCode = System.Windows.Forms.Keys.Up OrElse e.KeyCode = System.Windows.Forms.Keys.Down) Then
            e.Handled = True
            e.SuppressKeyPress = True
            QaidQuickMoveFocusedLine(If(e.KeyCode = System.Windows.Forms.Keys.Up, -1, 1))
            Return True
        End If
        ' Ctrl+S is taken here only when the line order has unsaved changes; otherwise it passes
        ' through.
        If e.Control AndAlso e.KeyCode = System.Windows.Forms.Keys.S AndAlso _qaidQuickBook.OrderDirty Then
            e.Handled = True
            e.SuppressKeyPress = True
            QaidQuickSaveOrder(True, True)
            Return True
        End If
        If e.Control AndAlso e.KeyCode = System.Windows.Forms.Keys.Enter Then Return QaidQuickHandleControlEnter(e)
        If e.Control AndAlso (e.KeyCode = System.Windows.Forms.Keys.Add OrElse e.KeyCode = System.Windows.Forms.Keys.Oemplus) Then Return QaidQuickHandleBalanceShortcut(e)
        ' Up or Down on a lookup column opens the picker instead of moving to another row.
        If (e.KeyCode = System.Windows.Forms.Keys.Up OrElse e.KeyCode = System.Windows.Forms.Keys.Down) AndAlso QaidQuickIsLookupColumn(GridView1.FocusedColumn) Then
            e.Handled = True
            e.SuppressKeyPress = True
            QaidQuickOpenLookup(GridView1.FocusedColumn, False)
            Return True
        End If
        ' Backspace or Delete first tries to clear a lookup cell. Delete removes the line only
        ' when no editor is open, so Delete inside a text editor still deletes characters.
        If e.KeyCode = System.Windows.Forms.Keys.Back OrElse e.KeyCode = System.Windows.Forms.Keys.Delete Then
            If QaidQuickClearLookupCell() Then
                e.Handled = True
                e.SuppressKeyPress = True
                Return True
            End If
            If e.KeyCode = System.Windows.Forms.Keys.Delete AndAlso GridView1.ActiveEditor Is Nothing AndAlso QaidQuickDeleteCurrentLine() Then
                e.Handled = True
                e.SuppressKeyPress = True
                Return True
            End If
        End If
        ' Past this point only a plain Enter, with no modifier key, is handled.
        If e.KeyCode <> System.Windows.Forms.Keys.Enter OrElse e.Shift OrElse e.Control OrElse e.Alt Then Return False
        Dim line = QaidQuickCurrentLine()
        Dim column = GridView1.FocusedColumn
        ' An untouched empty draft after a balanced journal sends Enter to the post button instead
        ' of the next cell.
        If line IsNot Nothing AndAlso column IsNot Nothing AndAlso QaidQuickEmptyDraftAfterBalancedJournal(line) Then
            e.Handled = True
            e.SuppressKeyPress = True
            QaidQuickFocusPostButton()
            Return True
        End If
        If line Is Nothing OrElse column Is Nothing OrElse Not QaidQuickCanEditColumn(column) Then Return False
        e.Handled = True
        e.SuppressKeyPress = True
        ' If the editor value cannot be posted, the key stays consumed and focus stays on the
        ' cell.
        If GridView1.ActiveEditor IsNot Nothing AndAlso Not GridView1.PostEditor() Then Return True
        ' An empty account, party or currency cell opens its picker instead of moving on.
        If QaidQuickLookupIsMissing(line, column) AndAlso QaidQuickShouldOpenMissingLookupOnEnter(column) Then
            QaidQuickOpenLookup(column, False)
            Return True
        End If
        Dim nextColumn = QaidQuickNextColumn(column)
        ' A line is complete at the note column or at the last editable column. A saved line
        ' (IDNumber > 0) is re-saved on every Enter, while a new draft is saved only once it is
        ' complete. A failed or incomplete save moves focus to the problem field.
        Dim completesLine = column Is colNote OrElse nextColumn Is Nothing
        If line.IDNumber > 0 OrElse completesLine Then
            Dim result = QaidQuickSaveLine(line, completesLine, True)
            If result.Status = SilaQaidLineSaveStatus.Failed OrElse result.Status = SilaQaidLineSaveStatus.Incomplete Then
                QaidQuickFocusSaveIssue(line, result, column)
                Return True
            End If
            If completesLine Then
                QaidQuickMoveToNewEntry()
                Return True
            End If
        End If
        If nextColumn IsNot Nothing Then QaidQuickFocusLine(line, nextColumn, True)
        Return True
    End Function
    ''' <summary>
    ''' True only for an unsaved, untouched line when there are saved lines whose debit and credit
    ''' sums, rounded to 3 decimals, match. For example, ma 100.0004 against da 100 rounds to 0 and
    ''' counts as balanced.
    ''' </summary>
    Friend Function QaidQuickEmptyDraftAfterBalancedJournal(line As VelratoQaidLineDraft) As Boolean
        If line Is Nothing OrElse line.IDNumber > 0 OrElse line.HasStarted OrElse _qaidQuickBook Is Nothing Then Return False
        Dim saved = _qaidQuickBook.Lines.Where(Function(item) item IsNot Nothing AndAlso item.IDNumber > 0).ToList()
        If saved.Count = 0 Then Return False
        Return Math.Round(saved.Sum(Function(item) item.ma) - saved.Sum(Function(item) item.da), 3) = 0
    End Function
    Friend Sub QaidQuickFocusPostButton()
        ' The open editor is closed first so that focus can leave the grid.
        If GridView1.ActiveEditor IsNot Nothing Then GridView1.CloseEditor()
        If BtnQaidDon.Visible AndAlso BtnQaidDon.Enabled Then BtnQaidDon.Select()
    End Sub
    ''' <summary>
    ''' A printable character typed on an empty, editable account cell becomes the search seed. The
    ''' lookup opens through BeginInvoke so that the current keystroke finishes before the picker
    ''' takes focus.
    ''' </summary>
    Friend Function QaidQuickTryTypeToSearch(ch As Char) As Boolean
        If Not _qaidQuickGridEnabled OrElse Char.IsControl(ch) OrElse Not QaidQuickCanEdit() Then Return False
        If GridView1.FocusedColumn IsNot colTreeName OrElse Not QaidQuickCanEditColumn(colTreeName) Then Return False
        Dim line = QaidQuickCurrentLine()
        If line Is Nothing OrElse line.TreeID > 0 OrElse line.PendingControlTreeID > 0 Then Return False
        _qaidQuickSearchSeed = ch.ToString()
        If IsHandleCreated Then BeginInvoke(New System.Windows.Forms.MethodInvoker(Sub() QaidQuickOpenLookup(colTreeName, False)))
        Return True
    End Function
#End Region
#Region "Quick header and lookup helpers"
    Friend Sub QaidAttachHeaderEnter()
        AddHandler DocumentDate.KeyDown, AddressOf QaidDocumentDateEnterKey
        AddHandler DocumentNo.KeyDown, AddressOf QaidDocumentNoEnterKey
    End Sub
    ''' <summary>
    ''' The document number takes focus only when it is visible, enabled and not read-only.
    ''' </summary>
    Friend Function QaidDocumentNoIsStop() As Boolean
        Return DocumentNo.Visible AndAlso DocumentNo.Enabled AndAlso Not DocumentNo.Properties.ReadOnly
    End Function
    Private Sub QaidDocumentDateEnterKey(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        ' Enter is left alone while the date popup is open so that it can pick a date.
        If e.KeyCode <> System.Windows.Forms.Keys.Enter OrElse e.Handled OrElse e.Shift OrElse e.Control OrElse e.Alt OrElse DocumentDate.IsPopupOpen Then Return
        e.Handled = True
        e.SuppressKeyPress = True
        If QaidDocumentNoIsStop() Then
            DocumentNo.Select()
            DocumentNo.SelectAll()
        Else
            QaidNote.Select()
            QaidNote.SelectAll()
        End If
    End Sub
    Private Sub QaidDocumentNoEnterKey(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode <> System.Windows.Forms.Keys.Enter OrElse e.Handled OrElse e.Shift OrElse e.Control OrElse e.Alt Then Return
        e.Handled = True
        e.SuppressKeyPress = True
        QaidNote.Select()
        QaidNote.SelectAll()
    End Sub
    Private Function QaidQuickIsLookupColumn(column As GridColumn) As Boolean
        Return column Is colTreeName OrElse column Is colPartyName OrElse column Is colTreeCostName OrElse
            column Is colProjectName OrElse column Is colProjectItemName OrElse column Is colCurrName OrElse column Is colGarmetraAmalName
    End Function
    ''' <summary>
    ''' The account counts as missing only when neither TreeID nor PendingControlTreeID is set. The
    ''' party counts as missing only after a pending control account is chosen and before a party is
    ''' picked.
    ''' </summary>
    Private Function QaidQuickLookupIsMissing(line As VelratoQaidLineDraft, column As GridColumn) As Boolean
        If line Is Nothing OrElse column Is Nothing Then Return False
        If column Is colTreeName Then Return line.TreeID <= 0 AndAlso line.PendingControlTreeID <= 0
        If column Is colPartyName Then Return line.PendingControlTreeID > 0 AndAlso line.PartyID <= 0
        If column Is colTreeCostName Then Return line.TreeCostID <= 0
        If column Is colProjectName Then Return line.ProjectID <= 0
        If column Is colProjectItemName Then Return line.ProjectItemID <= 0
        If column Is colCurrName Then Return line.CurrID <= 0
        If column Is colGarmetraAmalName Then Return line.GarmetraAmalID <= 0
        Return False
    End Function
    ''' <summary>
    ''' Only these three columns open their picker on Enter; other empty lookups are passed over.
    ''' </summary>
    Private Function QaidQuickShouldOpenMissingLookupOnEnter(column As GridColumn) As Boolean
        Return column Is colTreeName OrElse column Is colPartyName OrElse column Is colCurrName
    End Function
    ''' <summary>
    ''' A saved line is deleted only after the user answers Yes, and answering No still returns True
    ''' so the key is swallowed. A started draft is discarded in the book, which returns the line to
    ''' focus next, and the header fields and totals are then refreshed.
    ''' </summary>
    Private Function QaidQuickDeleteCurrentLine() As Boolean
        If Not QaidQuickCanEdit() Then Return False
        Dim line = QaidQuickCurrentLine()
        If line Is Nothing OrElse Not line.HasStarted Then Return False
        If line.IDNumber > 0 Then
            If DevExpress.XtraEditors.XtraMessageBox.Show("هل تريد تأكيد حذف البند رقم [ " & line.GridIndex & " ] من القيد؟", "رسـالة", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Exclamation) <> System.Windows.Forms.DialogResult.Yes Then Return True
            DeleteQaidRow(line.IDNumber)
            Return True
        End If
        Dim nextLine = _qaidQuickBook.DiscardDraft(line, QaidQuickDefaultCurrencyID(), QaidQuickDefaultCurrencyName())
        QaidQuickPopulateDocumentFields(nextLine)
        QaidQuickRefreshTotals()
        QaidQuickFocusLine(nextLine, QaidQuickFirstEditableColumn(), True)
        Return True
    End Function
    ''' <summary>
    ''' A field name only counts when its column is visible. With no fallback, focus goes to
    ''' colCurrma.
    ''' </summary>
    Private Function QaidQuickColumn(fieldName As String, fallback As GridColumn) As GridColumn
        If Not String.IsNullOrWhiteSpace(fieldName) Then
            Dim column = GridView1.Columns.ColumnByFieldName(fieldName)
            If column IsNot Nothing AndAlso column.VisibleIndex >= 0 Then Return column
        End If
        Return If(fallback, colCurrma)
    End Function
    Private Sub QaidQuickFocusSaveIssue(line As VelratoQaidLineDraft, result As VelratoQaidLineSaveResult, fallback As GridColumn)
        ' Note errors refer to the header note, so focus goes there instead of to a grid cell.
        If result.ErrorCode = "QAID_NOTE" OrElse result.ErrorCode = "MISSING_NOTE" Then
            QaidQuickFocusQaidNote()
            Return
        End If
        QaidQuickFocusLine(line, QaidQuickColumn(result.FocusField, fallback), True)
    End Sub
    Friend Sub QaidQuickHandleCellValueChanged(rowHandle As Integer, column As GridColumn)
        ' _qaidQuickInternalChange stops the handler from re-entering itself when the values it
        ' sets here raise further change events.
        If Not _qaidQuickGridEnabled OrElse _qaidQuickInternalChange OrElse column Is Nothing OrElse Not QaidQuickCanEdit() Then Return
        Dim line = TryCast(GridView1.GetRow(rowHandle), VelratoQaidLineDraft)
        If line Is Nothing Then Return
        _qaidQuickInternalChange = True
        Try
            ' Each line holds debit or credit, not both: a non-zero currency debit clears the
            ' currency credit, and the reverse. For example, typing 50 into Currma on a line with
            ' Currda 20 sets Currda to 0.
            If column Is colCurrma AndAlso line.Currma <> 0 Then line.Currda = 0
            If column Is colCurrda AndAlso line.Currda <> 0 Then line.Currma = 0
            ' An amount or rate edit normalizes the line through the validator and then updates
            ' the totals and the currency columns.
            If column Is colCurrma OrElse column Is colCurrda OrElse column Is colCurrSarf OrElse column Is colma OrElse column Is colda Then
                VelratoQaidLineValidator.Normalize(line, QaidQuickValidationContext())
                QaidQuickRefreshTotals()
            End If
        Finally
            _qaidQuickInternalChange = False
        End Try
        ' The row is redrawn after the flag is reset so that the grid shows the normalized values.
        GridView1.RefreshRow(rowHandle)
    End Sub
#End Region
#Region "Quick draft row styling"
    Private Function QaidQuickDraftTextColor() As Color
        Return Color.FromArgb(190, 100, 35)
    End Function
    Private Sub GridView1_QuickRowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        ' Unsaved lines are drawn in the draft colour. An empty line date is drawn in grey text,
        ' and that rule is checked first, so it takes priority on draft rows too.
        If Not _qaidQuickGridEnabled OrElse e Is Nothing OrElse e.RowHandle < 0 Then Return
        Dim line = TryCast(GridView1.GetRow(e.RowHandle), VelratoQaidLineDraft)
        If line Is Nothing Then Return
        If e.Column Is colLineDate AndAlso Not line.LineDate.HasValue Then
            e.Appearance.ForeColor = SystemColors.GrayText
            e.Appearance.Options.UseForeColor = True
            Return
        End If
        If line.IDNumber <= 0 Then
            e.Appearance.ForeColor = QaidQuickDraftTextColor()
            e.Appearance.Options.UseForeColor = True
        End If
    End Sub
#End Region
End Class
