' Hosts a right-to-left DevExpress grid that edits an invoice's expense lines and hands them back
' as detached copies. BindLines loads clones of the caller's lines into a BindingList. The user
' changes them through the Add, Delete and Move commands, Enter-key navigation and search dialogs,
' which query the database for accounts and currencies. CommitLines posts any open editor and
' returns cloned, ordered, non-empty lines. Every edit path first asks the MutationAllowed
' callback. Column fitting runs at once and again on a one-tick timer, and each new readable grid
' height is announced through ReadableHeightChanged.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Public Class SilaInvoiceExpenseGridUi
    Inherits PanelControl

    ''' <summary>
    ''' Used only by the account and currency lookups; SetConnectionContext replaces it, which
    ''' affects later lookups only.
    ''' </summary>
    Private _connectionString As String
    ''' <summary>
    ''' Template mode hides the amount and rate columns, adds the move commands and forces
    ''' CurrCredit to zero on load and on commit.
    ''' </summary>
    Private ReadOnly _template As Boolean
    Private ReadOnly _grid As New GridControl()
    Private ReadOnly _view As New GridView()
    Private ReadOnly _rows As New BindingList(Of VelratoInvoiceExpenseLine)()
    ''' <summary>
    ''' Width floors per field, recorded when columns are created; FitExpenseColumns raises any
    ''' column whose MinWidth has dropped below its floor.
    ''' </summary>
    Private ReadOnly _minimumWidths As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
    Private ReadOnly _addButton As New VelratoInvoiceExpenseCommand("Add")
    Private ReadOnly _removeButton As New VelratoInvoiceExpenseCommand("Delete")
    Private ReadOnly _moveUpButton As New VelratoInvoiceExpenseCommand("MoveUp")
    Private ReadOnly _moveDownButton As New VelratoInvoiceExpenseCommand("MoveDown")
    Private ReadOnly _showCommands As Boolean
    ''' <summary>
    ''' Set while the list is filled, cleared, reordered or a new row is initialised, so
    ''' ExpenseCellChanged does not total or raise ExpensesChanged for these changes.
    ''' </summary>
    Private _binding As Boolean
    ''' <summary>
    ''' Re-entrancy guard, since ExpenseKeyDown is attached both to the view and to the open cell
    ''' editor and itself opens editors and dialogs.
    ''' </summary>
    Private _handlingKey As Boolean
    ''' <summary>
    ''' The cell editor that currently carries the KeyDown handler, kept so the handler can be
    ''' detached on hide or dispose.
    ''' </summary>
    Private _activeEditor As BaseEdit
    Private _committing As Boolean
    ''' <summary>
    ''' _fitting blocks recursion when width changes raise Layout again; _fitQueued makes repeated
    ''' queue requests collapse into one timer tick.
    ''' </summary>
    Private _fitting As Boolean
    Private _fitQueued As Boolean
    ''' <summary>
    ''' A 1 ms interval runs the queued fit after the current batch of window messages has been
    ''' processed.
    ''' </summary>
    Private ReadOnly _fitTimer As New Timer() With {.Interval = 1}
    ''' <summary>
    ''' Last height reported; ReadableHeightChanged fires only when a new positive value differs
    ''' from it.
    ''' </summary>
    Private _minimumReadableGridHeight As Integer
    Private _notifyingReadableHeight As Boolean
    Private _showingMutationReason As Boolean
    ''' <summary>
    ''' When Nothing, editing is always allowed; MutationDeniedReason supplies the message shown
    ''' when editing is refused.
    ''' </summary>
    Public Property MutationAllowed As Func(Of Boolean)
    Public Property MutationDeniedReason As Func(Of String)
    Public Event ExpensesChanged As EventHandler
    Public Event ReadableHeightChanged As EventHandler

    Public Sub New(connectionString As String, Optional template As Boolean = False, Optional showCommands As Boolean = True)
        _connectionString = connectionString
        _template = template
        _showCommands = showCommands
        BorderStyle = BorderStyles.NoBorder
        RightToLeft = RightToLeft.Yes
        ' Uses FlowDirection.RightToLeft inside a left-to-right panel, so the buttons line up from
        ' the right edge in the order they are added.
        Dim commandPanel As New FlowLayoutPanel() With {
            .Dock = DockStyle.Top, .Height = 40, .RightToLeft = RightToLeft.No, .FlowDirection = FlowDirection.RightToLeft, .Padding = New Padding(6, 6, 6, 6)}
        AddHandler _addButton.Click, AddressOf AddExpense
        AddHandler _removeButton.Click, AddressOf RemoveExpense
        commandPanel.Controls.Add(_addButton)
        commandPanel.Controls.Add(_removeButton)
        ' The move buttons exist in every mode but are only shown and wired in template mode.
        If template Then
            commandPanel.Controls.Add(_moveUpButton)
            commandPanel.Controls.Add(_moveDownButton)
            AddHandler _moveUpButton.Click, Sub(sender, e) MoveExpense(-1)
            AddHandler _moveDownButton.Click, Sub(sender, e) MoveExpense(1)
        End If
        _grid.Dock = DockStyle.Fill
        _grid.Name = "InvoiceExpenseGridControl"
        _view.Name = "InvoiceExpenseGridView"
        _grid.MainView = _view
        _grid.ViewCollection.Add(_view)
        _view.OptionsView.ShowGroupPanel = False
        _view.OptionsView.ShowIndicator = True
        _view.OptionsView.ShowFooter = Not template
        _view.OptionsView.ShowAutoFilterRow = False
        _view.OptionsBehavior.EditorShowMode = EditorShowMode.MouseDown
        _view.OptionsBehavior.AllowAddRows = DefaultBoolean.True
        _view.OptionsBehavior.AllowDeleteRows = DefaultBoolean.False
        ' With command buttons the bottom new-item row is hidden; without them, it is the only way
        ' to add a line. RefreshMutationState applies the same rule.
        _view.OptionsView.NewItemRowPosition = If(showCommands, NewItemRowPosition.None, NewItemRowPosition.Bottom)
        _view.NewItemRowText = "انقر لإضافة بند مصروف"
        _view.OptionsSelection.MultiSelect = False
        _view.OptionsView.ColumnAutoWidth = False
        _view.Appearance.HeaderPanel.Font = New Font("Segoe UI", 9.0F)
        _view.Appearance.HeaderPanel.Options.UseFont = True
        _view.Appearance.HeaderPanel.Options.UseTextOptions = True
        _view.Appearance.HeaderPanel.TextOptions.HAlignment = HorzAlignment.Center
        _view.Appearance.Row.Font = New Font("Segoe UI", 10.0F)
        _view.Appearance.Row.Options.UseFont = True
        _view.Appearance.Row.Options.UseTextOptions = True
        _view.Appearance.Row.TextOptions.HAlignment = HorzAlignment.Center
        _view.Appearance.Row.TextOptions.VAlignment = VertAlignment.Center
        _view.Appearance.FooterPanel.Options.UseTextOptions = True
        _view.Appearance.FooterPanel.TextOptions.HAlignment = HorzAlignment.Center
        _view.Appearance.FooterPanel.TextOptions.VAlignment = VertAlignment.Center
        _view.RowHeight = 26
        _view.ColumnPanelRowHeight = 28
        _view.IndicatorWidth = 32
        ' Amount and rate are editable only outside template mode; their n3 and n4 formats match
        ' the 3- and 4-decimal rounding in ValidateExpenseEditor.
        AddColumn("CurrCredit", "الدائن", 108, Not template, "n3")
        AddLookupColumn("CurrName", "العملة", 95, AddressOf PickCurrency)
        AddColumn("CurrSarf", "سعر الصرف", 105, Not template, "n4")
        AddColumn("TreeParentName", "الحساب الرئيسي", 170, False)
        AddLookupColumn("TreeName", "اسم الحساب", 210, AddressOf PickAccount)
        AddColumn("Note", "ملاحظات / البيان", 260, True)
        ' Hidden ID fields, so the view still holds the keys behind the displayed account and
        ' currency names.
        _view.Columns.AddField("CurrID").Visible = False
        _view.Columns.AddField("TreeID").Visible = False
        ' The parent account name is filled by PickAccount, so the column cannot take focus.
        _view.Columns("TreeParentName").OptionsColumn.AllowFocus = False
        _view.Columns("Note").AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        ' Footer sum of the amounts; the footer itself is shown only outside template mode.
        _view.Columns("CurrCredit").SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
        _view.Columns("CurrCredit").SummaryItem.DisplayFormat = "{0:n3}"
        _view.Columns("CurrCredit").AppearanceCell.Options.UseTextOptions = True
        _view.Columns("CurrCredit").AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        If template Then
            _view.Columns("CurrCredit").Visible = False
            _view.Columns("CurrSarf").Visible = False
        End If
        AddHandler _view.ShowingEditor, AddressOf ShowingExpenseEditor
        AddHandler _view.ValidatingEditor, AddressOf ValidateExpenseEditor
        AddHandler _view.CellValueChanged, AddressOf ExpenseCellChanged
        AddHandler _view.InitNewRow, AddressOf InitializeExpenseRow
        AddHandler _view.KeyDown, AddressOf ExpenseKeyDown
        AddHandler _view.ShownEditor, AddressOf ExpenseEditorShown
        AddHandler _view.HiddenEditor, AddressOf ExpenseEditorHidden
        ' Resize and Layout both go to the same fit routine; _fitting stops the Layout raised by a
        ' fit from starting another one.
        AddHandler _grid.Resize, AddressOf ExpenseGridResized
        AddHandler _view.Layout, AddressOf ExpenseGridResized
        AddHandler _view.RowCountChanged, AddressOf ExpenseGridRowCountChanged
        ' The queue refuses to run until the grid is visible and has a handle, so both events
        ' retry it at those moments.
        AddHandler _grid.VisibleChanged, AddressOf ExpenseGridVisibilityChanged
        AddHandler _grid.HandleCreated, AddressOf ExpenseGridVisibilityChanged
        AddHandler _fitTimer.Tick, AddressOf DeferredExpenseGridFit
        AddHandler _grid.MouseDown, AddressOf ExpenseGridMouseDown
        ' Shared layout event, removed in Dispose; ExpenseLayoutRestored ignores notifications for
        ' other views.
        AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf ExpenseLayoutRestored
        _grid.DataSource = _rows
        Controls.Add(_grid)
        If showCommands Then
            Controls.Add(commandPanel)
        End If
        ' Runs before a handle exists, so MinimumReadableGridHeight returns 0 here and no height
        ' event is raised yet.
        FitExpenseColumns()
        UpdateTotal()
    End Sub

    Public ReadOnly Property ExpenseView As GridView
        Get
            Return _view
        End Get
    End Property

    Public ReadOnly Property HasExpenseRows As Boolean
        Get
            ' Blank rows, such as a new-item row holding only its default currency, do not count.
            Return _rows.Any(AddressOf IsExpenseRow)
        End Get
    End Property

    Public ReadOnly Property MinimumReadableGridHeight As Integer
        Get
            ' Returns 0 until the grid's view info has been computed for the current client size;
            ' callers treat 0 as unknown.
            If IsDisposed OrElse Disposing OrElse _grid.IsDisposed OrElse Not _grid.IsHandleCreated Then Return 0
            Dim viewInfo = TryCast(_view.GetViewInfo(), GridViewInfo)
            If viewInfo Is Nothing OrElse viewInfo.ViewRects Is Nothing OrElse
               viewInfo.ClientBounds.Width <= 0 OrElse viewInfo.ViewRects.ColumnPanel.Height <= 0 OrElse
               viewInfo.Bounds.Size <> _grid.ClientSize Then Return 0
            ' The result is the grid's chrome (header, footer, borders) plus one row. Row height
            ' is the largest of RowHeight and each visible row. Example: client 300, rows area
            ' 220, rows 26 gives 300 - 220 + 26 = 106; the outer Max keeps it at least one row
            ' tall.
            Dim rowHeight = Math.Max(0, _view.RowHeight)
            For Each row In viewInfo.RowsInfo
                rowHeight = Math.Max(rowHeight, row.Bounds.Height)
            Next
            If rowHeight <= 0 Then Return 0
            Return Math.Max(rowHeight, _grid.ClientSize.Height - Math.Max(0, viewInfo.ViewRects.Rows.Height) + rowHeight)
        End Get
    End Property

    Private Sub NotifyReadableGridHeight()
        ' The guard keeps a handler that resizes the panel from re-entering; heights of 0 or
        ' unchanged heights are never sent.
        If _notifyingReadableHeight OrElse IsDisposed OrElse Disposing Then Return
        Dim height = MinimumReadableGridHeight
        If height <= 0 OrElse height = _minimumReadableGridHeight Then Return
        _minimumReadableGridHeight = height
        _notifyingReadableHeight = True
        Try
            RaiseEvent ReadableHeightChanged(Me, EventArgs.Empty)
        Finally
            _notifyingReadableHeight = False
        End Try
    End Sub

    Private Shared Function IsExpenseRow(line As VelratoInvoiceExpenseLine) As Boolean
        ' A line counts as real if it has a saved ID, an account, a non-zero amount or a non-blank
        ' note; currency and rate alone do not count.
        Return line IsNot Nothing AndAlso (line.ExpenseID > 0 OrElse line.TreeID > 0 OrElse
            line.CurrCredit <> 0D OrElse Not String.IsNullOrWhiteSpace(line.Note))
    End Function

    Private Sub FitExpenseColumns()
        ' Reapplies the width floors, then lets the helper stretch the Note column to fill the
        ' remaining width. The height is reported after the guard is cleared.
        If _fitting OrElse IsDisposed Then Return
        _fitting = True
        Try
            For Each entry In _minimumWidths
                Dim column = _view.Columns(entry.Key)
                If column IsNot Nothing AndAlso column.MinWidth < entry.Value Then column.MinWidth = entry.Value
            Next
            VelratoGridFillWidthHelper.Apply(_view, _view.Columns("Note"), True)
        Finally
            _fitting = False
        End Try
        NotifyReadableGridHeight()
    End Sub

    Private Sub ExpenseGridResized(sender As Object, e As EventArgs)
        ' Fits now and again after the layout settles, because the view info read for the height
        ' can still be stale during the event.
        If _fitting OrElse IsDisposed OrElse Disposing Then Return
        FitExpenseColumns()
        QueueExpenseGridFit()
    End Sub

    Private Sub ExpenseGridVisibilityChanged(sender As Object, e As EventArgs)
        QueueExpenseGridFit()
    End Sub

    Private Sub ExpenseGridRowCountChanged(sender As Object, e As EventArgs)
        QueueExpenseGridFit()
    End Sub

    Private Sub QueueExpenseGridFit()
        ' Coalesces requests; does nothing while a fit runs, when a fit is already pending, or
        ' before the grid can lay out.
        If _fitting OrElse _fitQueued OrElse IsDisposed OrElse Disposing OrElse
           _grid.IsDisposed OrElse Not _grid.Visible OrElse Not _grid.IsHandleCreated Then Return
        _fitQueued = True
        _fitTimer.Start()
    End Sub

    Private Sub DeferredExpenseGridFit(sender As Object, e As EventArgs)
        ' The timer is stopped and the flag cleared before the guard, so each queued request
        ' causes at most one fit and later requests are never blocked.
        _fitTimer.Stop()
        _fitQueued = False
        If IsDisposed OrElse Disposing OrElse _grid.IsDisposed OrElse Not _grid.Visible OrElse Not _grid.IsHandleCreated Then Return
        FitExpenseColumns()
    End Sub

    Private Sub ExpenseLayoutRestored(ByVal view As Object)
        If ReferenceEquals(view, _view) Then
            FitExpenseColumns()
            QueueExpenseGridFit()
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Stops and disposes the timer first so no tick can reach a disposed grid, then detaches
        ' every handler wired in the constructor, plus the one on the open editor.
        If disposing Then
            _fitTimer.Stop()
            _fitQueued = False
            RemoveHandler _fitTimer.Tick, AddressOf DeferredExpenseGridFit
            _fitTimer.Dispose()
            RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf ExpenseLayoutRestored
            RemoveHandler _grid.Resize, AddressOf ExpenseGridResized
            RemoveHandler _view.Layout, AddressOf ExpenseGridResized
            RemoveHandler _view.RowCountChanged, AddressOf ExpenseGridRowCountChanged
            RemoveHandler _grid.VisibleChanged, AddressOf ExpenseGridVisibilityChanged
            RemoveHandler _grid.HandleCreated, AddressOf ExpenseGridVisibilityChanged
            RemoveHandler _grid.MouseDown, AddressOf ExpenseGridMouseDown
            If _activeEditor IsNot Nothing Then RemoveHandler _activeEditor.KeyDown, AddressOf ExpenseKeyDown
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public Sub SetConnectionContext(ByVal connectionString As String)
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' Called by the host whenever the callback's answer may have changed; the individual handlers
    ''' also re-check it on every action.
    ''' </summary>
    Public Sub RefreshMutationState()
        Dim allowed = CanMutate()
        _addButton.Enabled = allowed
        _removeButton.Enabled = allowed
        _moveUpButton.Enabled = allowed
        _moveDownButton.Enabled = allowed
        _view.OptionsBehavior.Editable = allowed
        _view.OptionsBehavior.ReadOnly = Not allowed
        _view.OptionsBehavior.AllowAddRows = If(allowed, DefaultBoolean.True, DefaultBoolean.False)
        ' Shows the bottom new-item row only when editing is allowed and no command buttons are
        ' shown.
        _view.OptionsView.NewItemRowPosition = If(allowed AndAlso Not _showCommands, NewItemRowPosition.Bottom, NewItemRowPosition.None)
    End Sub

    Public Sub BindLines(lines As IEnumerable(Of VelratoInvoiceExpenseLine))
        ' Adds clones, so grid edits do not touch the caller's objects. List events are off during
        ' the fill and followed by one ResetBindings. _binding suppresses ExpensesChanged, so
        ' loading is never reported as a user change. A Nothing argument just empties the grid.
        _binding = True
        Try
            _rows.RaiseListChangedEvents = False
            _rows.Clear()
            If lines IsNot Nothing Then
                For Each line In lines
                    Dim copy = CloneLine(line)
                    If _template Then copy.CurrCredit = 0D
                    _rows.Add(copy)
                Next
            End If
        Finally
            _rows.RaiseListChangedEvents = True
            _rows.ResetBindings()
            _binding = False
            UpdateTotal()
        End Try
    End Sub

    Public Sub ClearDisplay()
        ' Closes the editor and discards any pending new row first, so half-typed values are not
        ' posted into the emptied list.
        _binding = True
        Try
            _view.HideEditor()
            _view.CancelUpdateCurrentRow()
            _rows.RaiseListChangedEvents = False
            _rows.Clear()
        Finally
            _rows.RaiseListChangedEvents = True
            _rows.ResetBindings()
            _binding = False
            UpdateTotal()
        End Try
    End Sub

    Public Function CommitLines() As List(Of VelratoInvoiceExpenseLine)
        ' Posts the open editor and throws if its value fails ValidateExpenseEditor. The guard
        ' skips this step on a nested call but still builds the result.
        If Not _committing Then
            _committing = True
            Try
                If _view.ActiveEditor IsNot Nothing AndAlso Not _view.PostEditor() Then
                    Throw New InvalidOperationException("صحح قيمة بند المصروف الحالية قبل الحفظ.")
                End If
                _view.UpdateCurrentRow()
            Finally
                _committing = False
            End Try
        End If
        Dim result As New List(Of VelratoInvoiceExpenseLine)()
        ' SortOrder is the row's position in the full list, blank rows included, so gaps can
        ' occur. Example: rows [A, blank, B] give A 0 and B 2. The caller receives clones.
        For index = 0 To _rows.Count - 1
            Dim row = CloneLine(_rows(index))
            If Not IsExpenseRow(row) Then Continue For
            row.SortOrder = index
            If _template Then row.CurrCredit = 0D
            result.Add(row)
        Next
        Return result
    End Function

    Public Shared Function CloneLine(line As VelratoInvoiceExpenseLine) As VelratoInvoiceExpenseLine
        ' The line must not be Nothing. RowVersion gets its own array copy so clones never share
        ' the byte array.
        Return New VelratoInvoiceExpenseLine() With {
            .ExpenseID = line.ExpenseID, .FatoraID = line.FatoraID, .DocumentType = line.DocumentType, .TreeID = line.TreeID,
            .TreeName = line.TreeName, .TreeParentName = line.TreeParentName, .CurrID = line.CurrID, .CurrName = line.CurrName,
            .CurrSarf = line.CurrSarf, .CurrCredit = line.CurrCredit, .Note = line.Note, .SortOrder = line.SortOrder,
            .TemplateExpenseID = line.TemplateExpenseID, .SourceProductID = line.SourceProductID,
            .RowVersion = If(line.RowVersion Is Nothing, Nothing, CType(line.RowVersion.Clone(), Byte()))}
    End Function

    Private Function CanMutate() As Boolean
        Return MutationAllowed Is Nothing OrElse MutationAllowed.Invoke()
    End Function

    Private Function EnsureMutationAllowed() As Boolean
        If CanMutate() Then Return True
        ShowMutationDeniedReason()
        Return False
    End Function

    Private Sub ShowMutationDeniedReason()
        ' Guard against stacked message boxes when several handlers are refused during one click;
        ' an empty or missing reason falls back to a fixed text.
        If _showingMutationReason Then Return
        _showingMutationReason = True
        Try
            Dim reason = If(MutationDeniedReason Is Nothing, "", MutationDeniedReason.Invoke())
            If String.IsNullOrWhiteSpace(reason) Then reason = "لا يمكن تعديل بنود المصاريف في حالة المستند الحالية."
            XtraMessageBox.Show(FindForm(), reason, "مصاريف الفاتورة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            _showingMutationReason = False
        End Try
    End Sub

    Private Sub ExpenseGridMouseDown(sender As Object, e As MouseEventArgs)
        ' Only acts when editing is refused and the left click lands on an editable, non-read-only
        ' cell, so the user is told why nothing opens.
        If e.Button <> MouseButtons.Left OrElse CanMutate() Then Return
        Dim hit = _view.CalcHitInfo(e.Location)
        If hit.InRowCell AndAlso hit.Column IsNot Nothing AndAlso hit.Column.OptionsColumn.AllowEdit AndAlso
           Not hit.Column.OptionsColumn.ReadOnly Then
            ShowMutationDeniedReason()
        End If
    End Sub

    Private Sub AddColumn(field As String, caption As String, width As Integer, editable As Boolean, Optional format As String = "")
        ' Width and MinWidth start equal and are recorded as the floor. Numeric columns get a
        ' plain text editor, so typed text reaches SilaDecimalExpression in ValidateExpenseEditor
        ' unchanged.
        Dim column = _view.Columns.AddVisible(field, caption)
        SilaGridAlignment.CenterColumn(column)
        column.Width = width
        column.MinWidth = width
        _minimumWidths(field) = width
        column.OptionsColumn.AllowEdit = editable
        column.OptionsColumn.ReadOnly = Not editable
        If format <> "" Then
            column.DisplayFormat.FormatType = FormatType.Numeric
            column.DisplayFormat.FormatString = format
            column.ColumnEdit = New RepositoryItemTextEdit()
        End If
    End Sub

    Private Sub AddLookupColumn(field As String, caption As String, width As Integer, click As EventHandler)
        ' Typing is disabled, so the value changes only through the search button. Exceptions from
        ' the lookup, such as SetCurrency rejecting a currency, are shown in the error dialog
        ' instead of escaping the event.
        Dim repository As New RepositoryItemButtonEdit()
        repository.AutoHeight = False
        repository.Buttons.Clear()
        repository.Buttons.Add(New EditorButton(ButtonPredefines.Search))
        repository.TextEditStyle = TextEditStyles.DisableTextEditor
        AddHandler repository.ButtonClick, Sub(sender, e)
            Try
                click(sender, EventArgs.Empty)
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity(
                    "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex,
                    "FrmInvoiceExpenseEditor.SelectAccountOrCurrency", FindForm(), ex.Message, MessageBoxIcon.Error, "")
            End Try
        End Sub
        _grid.RepositoryItems.Add(repository)
        Dim column = _view.Columns.AddVisible(field, caption)
        SilaGridAlignment.CenterColumn(column)
        column.ColumnEdit = repository
        column.Width = width
        column.MinWidth = width
        _minimumWidths(field) = width
    End Sub

    Private Sub AddExpense(sender As Object, e As EventArgs)
        ' Appends a row, focuses its account cell and opens the account search. If no account ends
        ' up set, whether from a cancel or a caught error, the row is removed again.
        ' ExpensesChanged is raised in either case. CommitLines overwrites the initial SortOrder.
        If Not EnsureMutationAllowed() Then Return
        Dim line As New VelratoInvoiceExpenseLine() With {.CurrCredit = 0D, .CurrSarf = 1D, .Note = "", .SortOrder = _rows.Count}
        _rows.Add(line)
        _view.FocusedRowHandle = _view.GetRowHandle(_rows.Count - 1)
        _view.FocusedColumn = _view.Columns("TreeName")
        Try
            PickAccount(sender, e)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmInvoiceExpenseEditor.SelectExpenseAccount", FindForm(), ex.Message, MessageBoxIcon.Error, "")
        End Try
        If line.TreeID <= 0 Then _rows.Remove(line)
        UpdateTotal()
        RaiseEvent ExpensesChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub RemoveExpense(sender As Object, e As EventArgs)
        ' Removes the focused row after a Yes/No confirmation; nothing happens without a focused
        ' row.
        If Not EnsureMutationAllowed() Then Return
        Dim line = TryCast(_view.GetFocusedRow(), VelratoInvoiceExpenseLine)
        If line Is Nothing Then Return
        If XtraMessageBox.Show(FindForm(), "هل تريد حذف بند المصروف؟", "حذف بند", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        _rows.Remove(line)
        UpdateTotal()
        RaiseEvent ExpensesChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub MoveExpense(direction As Integer)
        ' direction is -1 or +1. Example: three rows with the last one focused moving down gives
        ' newIndex 3 >= 3, so it returns. Events are off during the swap so the grid refreshes
        ' once, and focus then follows the moved row.
        If Not EnsureMutationAllowed() Then Return
        Dim line = TryCast(_view.GetFocusedRow(), VelratoInvoiceExpenseLine)
        If line Is Nothing Then Return
        Dim oldIndex = _rows.IndexOf(line)
        Dim newIndex = oldIndex + direction
        If newIndex < 0 OrElse newIndex >= _rows.Count Then Return
        _binding = True
        Try
            _rows.RaiseListChangedEvents = False
            _rows.RemoveAt(oldIndex)
            _rows.Insert(newIndex, line)
        Finally
            _rows.RaiseListChangedEvents = True
            _rows.ResetBindings()
            _binding = False
        End Try
        _view.FocusedRowHandle = _view.GetRowHandle(newIndex)
        RaiseEvent ExpensesChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub InitializeExpenseRow(sender As Object, e As InitNewRowEventArgs)
        ' Defaults for the new-item row: amount 0, rate 1 and the SysCurrID currency. _binding
        ' keeps these assignments from being reported as user edits.
        _binding = True
        Try
            Dim line = TryCast(_view.GetRow(e.RowHandle), VelratoInvoiceExpenseLine)
            If line Is Nothing Then Return
            line.CurrCredit = 0D
            line.CurrSarf = 1D
            line.CurrID = CLng(SysCurrID)
            line.CurrName = CStr(SysCurrName)
            line.Note = ""
        Finally
            _binding = False
        End Try
    End Sub

    Private Sub ExpenseEditorShown(sender As Object, e As EventArgs)
        ' Attaching the key handler to the in-place editor lets keys pressed while a cell is being
        ' edited reach ExpenseKeyDown too.
        _activeEditor = _view.ActiveEditor
        If _activeEditor IsNot Nothing Then AddHandler _activeEditor.KeyDown, AddressOf ExpenseKeyDown
    End Sub

    Private Sub ExpenseEditorHidden(sender As Object, e As EventArgs)
        If _activeEditor IsNot Nothing Then RemoveHandler _activeEditor.KeyDown, AddressOf ExpenseKeyDown
        _activeEditor = Nothing
    End Sub

    Private Sub ExpenseKeyDown(sender As Object, e As KeyEventArgs)
        ' Handles only Delete (with Ctrl, or when no editor is open), Up/Down in a lookup column,
        ' and plain Enter. The key is marked handled before the permission check, so the grid
        ' ignores it even when editing is refused.
        If e.Handled OrElse _handlingKey Then Return
        Dim column = _view.FocusedColumn
        If column Is Nothing Then Return
        Dim isLookupColumn = column.FieldName = "TreeName" OrElse column.FieldName = "CurrName"
        Dim isDeleteRequested = e.KeyCode = Keys.Delete AndAlso (e.Control OrElse _view.ActiveEditor Is Nothing)
        Dim isLookupListNavigation = isLookupColumn AndAlso (e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down)
        If Not (isDeleteRequested OrElse isLookupListNavigation OrElse
            (e.KeyCode = Keys.Enter AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt)) Then Return
        e.Handled = True
        e.SuppressKeyPress = True
        If Not EnsureMutationAllowed() Then Return
        _handlingKey = True
        Try
            If isDeleteRequested Then
                RemoveExpense(sender, EventArgs.Empty)
                Return
            End If
            ' Posts the editor first; an invalid value keeps focus in the cell.
            If _view.ActiveEditor IsNot Nothing AndAlso Not _view.PostEditor() Then Return
            _view.UpdateCurrentRow()
            Dim line = TryCast(_view.GetFocusedRow(), VelratoInvoiceExpenseLine)
            If line Is Nothing Then Return
            ' In a lookup column, Up/Down always opens the search, and Enter opens it only while
            ' that column's ID is still unset.
            If isLookupListNavigation OrElse
               (isLookupColumn AndAlso ((column.FieldName = "TreeName" AndAlso line.TreeID <= 0) OrElse
                (column.FieldName = "CurrName" AndAlso line.CurrID <= 0))) Then
                If column.FieldName = "TreeName" Then PickAccount(sender, EventArgs.Empty) Else PickCurrency(sender, EventArgs.Empty)
                Return
            End If
            ' Enter moves to the next editable visible column by VisibleIndex; past the last one,
            ' or when the current column is not in the list (IndexOf -1 gives 0), it adds a row.
            ' Example: in CurrCredit, CurrName, CurrSarf, TreeName, Note, Enter on Note gives 5 =
            ' Count, so a new row starts.
            Dim columns = _view.VisibleColumns.Cast(Of GridColumn)().Where(Function(item) item.OptionsColumn.AllowEdit AndAlso
                Not item.OptionsColumn.ReadOnly).OrderBy(Function(item) item.VisibleIndex).ToList()
            Dim index = columns.IndexOf(column) + 1
            If index > 0 AndAlso index < columns.Count Then
                _view.FocusedColumn = columns(index)
            Else
                _view.AddNewRow()
                _view.FocusedColumn = _view.Columns(If(_template, "TreeName", "CurrCredit"))
            End If
            _view.ShowEditor()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmInvoiceExpenseEditor.SaveExpenses", FindForm(), ex.Message, MessageBoxIcon.Exclamation, "")
        Finally
            _handlingKey = False
        End Try
    End Sub

    Private Sub ShowingExpenseEditor(sender As Object, e As CancelEventArgs)
        ' Refuses every cell editor while editing is denied and tells the user why.
        e.Cancel = Not CanMutate()
        If e.Cancel Then ShowMutationDeniedReason()
    End Sub

    Private Sub ValidateExpenseEditor(sender As Object, e As BaseContainerValidateEditorEventArgs)
        ' Only the amount and rate columns are checked: the amount must be 0 or more and the rate
        ' above 0.
        Dim column = _view.FocusedColumn
        If column Is Nothing Then Return
        Dim fieldName = column.FieldName
        If fieldName <> "CurrCredit" AndAlso fieldName <> "CurrSarf" Then Return
        Dim expression As Decimal
        Dim errorMessage As String = Nothing
        If Not SilaDecimalExpression.TryCalculate(Convert.ToString(e.Value), expression, errorMessage) OrElse
           (fieldName = "CurrCredit" AndAlso expression < 0D) OrElse (fieldName = "CurrSarf" AndAlso expression <= 0D) Then
            e.Valid = False
            e.ErrorText = If(String.IsNullOrEmpty(errorMessage), "أدخل قيمة صحيحة؛ المصروف غير سالب وسعر الصرف أكبر من صفر.", errorMessage)
            Return
        End If
        ' Rounds away from zero to the display precision. Examples: an amount of 2.0005 becomes
        ' 2.001, and a rate of 1.23455 becomes 1.2346.
        e.Value = Decimal.Round(expression, If(fieldName = "CurrCredit", 3, 4), MidpointRounding.AwayFromZero)
    End Sub

    Private Sub ExpenseCellChanged(sender As Object, e As CellValueChangedEventArgs)
        ' Only user edits reach the total and the event; programmatic changes made under _binding
        ' are skipped.
        If _binding Then Return
        UpdateTotal()
        RaiseEvent ExpensesChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub UpdateTotal()
        ' Recomputes the footer sum; called after list changes that raise no cell event.
        _view.UpdateTotalSummary()
    End Sub

    Private Sub PickAccount(sender As Object, e As EventArgs)
        ' Searches leaf accounts only; a cancel (TreeID <= 0) leaves the line unchanged. The
        ' parent name is read with a separate query. The currency comes from the account when it
        ' has one, otherwise from SysCurrID when that is positive. SetCurrency can throw, and
        ' every caller catches this.
        If Not EnsureMutationAllowed() Then Return
        Dim line = TryCast(_view.GetFocusedRow(), VelratoInvoiceExpenseLine)
        If line Is Nothing Then Return
        Using dialog As New FrmSearchTree()
            dialog.PrepareForDialog(Nothing)
            dialog.ChildOnly = True
            dialog.RequireLeafAccount = True
            dialog.ShowDialog(FindForm())
            If dialog.TreeID <= 0 Then Return
            line.TreeID = dialog.TreeID
            line.TreeName = dialog.TreeName
            Dim parent = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection("SELECT ISNULL(parent.TreeName,N'') AS TreeParentName FROM dbo.TblTree child LEFT JOIN dbo.TblTree parent ON parent.TreeID=child.TreeParentID WHERE child.TreeID=" & CStr(dialog.TreeID), 30, _connectionString, Nothing)
            line.TreeParentName = If(parent.Rows.Count = 0, "", Convert.ToString(parent.Rows(0)("TreeParentName")))
            If dialog.TreeCurrID > 0 Then
                SetCurrency(line, dialog.TreeCurrID)
            ElseIf CLng(SysCurrID) > 0 Then
                SetCurrency(line, CLng(SysCurrID))
            End If
        End Using
        ' The line was changed directly rather than through the grid, so ResetBindings is needed
        ' to redraw it.
        _rows.ResetBindings()
        UpdateTotal()
        RaiseEvent ExpensesChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub PickCurrency(sender As Object, e As EventArgs)
        If Not EnsureMutationAllowed() Then Return
        Dim line = TryCast(_view.GetFocusedRow(), VelratoInvoiceExpenseLine)
        If line Is Nothing Then Return
        Using dialog As New FrmSearch()
            ' The search returns the currency's CurrID as ReturnedNo, because the query maps
            ' CurrID to the no column; deleted currencies are left out.
            dialog.Query = "SELECT CurrID AS i,CurrID AS no,CurrName AS name FROM dbo.TblCurrency WHERE ISNULL(Del,0)<>1"
            dialog.GridView1.Columns.ColumnByName("colName").Caption = "العملة"
            dialog.ShowDialog(FindForm())
            If dialog.ReturnedNo <= 0 Then Return
            SetCurrency(line, dialog.ReturnedNo)
        End Using
        _rows.ResetBindings()
        UpdateTotal()
        RaiseEvent ExpensesChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub SetCurrency(line As VelratoInvoiceExpenseLine, currencyId As Long)
        ' Requires exactly one live currency row. A null CurrSarf reads as 0, the currency equal
        ' to SysCurrID is forced to rate 1, and any other non-positive rate throws before the line
        ' is changed.
        Dim table = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection("SELECT CurrName,CurrSarf FROM dbo.TblCurrency WHERE ISNULL(Del,0)<>1 AND CurrID=" & CStr(currencyId), 30, _connectionString, Nothing)
        If table.Rows.Count <> 1 Then Throw New InvalidOperationException("العملة المختارة غير موجودة.")
        Dim rate = If(table.Rows(0).IsNull("CurrSarf"), 0D, Convert.ToDecimal(table.Rows(0)("CurrSarf")))
        If currencyId = SysCurrID Then rate = 1D
        If rate <= 0D Then Throw New InvalidOperationException("العملة المختارة لا تملك سعر صرف صحيحاً.")
        line.CurrID = currencyId
        line.CurrName = Convert.ToString(table.Rows(0)("CurrName"))
        line.CurrSarf = rate
    End Sub
End Class
