' A panel that keeps the charge lines of one currency buy or sell in an in-memory DataTable, shows
' them in a DevExpress grid, and shows two labels under the grid: the journal sentence of the
' focused line and the base-currency totals. The host sets the connection and currency options,
' calls BindLines to load saved lines, listens to LinesChanged, and calls CommitLines to read the
' lines back. User edits go through grid events into ViewCellValueChanged or a button handler,
' which fill defaults and then call MarkChanged; MarkChanged keeps one blank trailing line,
' refreshes the labels and raises the event. The _binding flag silences those handlers while rows
' are written in bulk, and the Seq column alone fixes the line order.
Option Strict On
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' Excel-style charges table for the بيع/شراء العملة "تكاليف ورسوم" tab.
''' One transaction has many charge lines; the caller collects the committed
''' lines into the journal (see FrmCurrencyEsal).
''' 
''' Each line carries an amount sign (موجب = دخول, سالب = خروج) plus an
''' optional 'يُدفع من / يُقبض في' counter account. A blank counter account
''' takes the default counter account set by the host, or the per-currency
''' account for foreign lines.
''' </summary>
Public Class SilaCurrencyChargeGridUi
    Inherits DevExpress.XtraEditors.PanelControl

    ' ---- hosting options (set by the host in Load) ----
    Public Property ConnectionString As String = ""
    ' currency named in the loaded-cost phrase of the journal preview
    Public Property LoadedCurrencyName As String = ""
    ' company base currency: foreign lines carry a prefilled multiplicative rate
    ' ('سعر الصرف') and the base amount is foreignAmount × rate
    Public Property BaseCurrencyId As Long = 0

    ''' <summary>
    ''' Backing field. The setter also switches the view's editability and adds or drops the blank
    ''' trailing line.
    ''' </summary>
    Private _readOnlyMode As Boolean

    ' when true: no blank trailing row, editing disabled (view/execute mode)
    Public Property ReadOnlyMode As Boolean
        Get
            Return _readOnlyMode
        End Get
        Set(value As Boolean)
            _readOnlyMode = value
            _view.OptionsBehavior.Editable = Not value
            ' The setter can run while the control is being torn down; in that case only the flag
            ' and Editable change, and no rows or labels are touched.
            If Not IsDisposed AndAlso Not Disposing Then
                If value Then
                    RemoveBlankRows()
                Else
                    EnsureTrailingBlankLine()
                End If
                RefreshSummary()
            End If
        End Set
    End Property

    ''' <summary>
    ''' True as soon as one line has an account, an amount or a note; a table holding only the blank
    ''' trailing line gives False.
    ''' </summary>
    Public ReadOnly Property HasLines As Boolean
        Get
            Return UserRows().Any(Function(row) Not IsBlankLine(row))
        End Get
    End Property

    ''' <summary>
    ''' Raised by MarkChanged after a user edit, move or delete. It is not raised during BindLines,
    ''' because _binding makes MarkChanged return early.
    ''' </summary>
    Public Event LinesChanged As EventHandler

    Private ReadOnly _grid As New DevExpress.XtraGrid.GridControl
    Private ReadOnly _view As New DevExpress.XtraGrid.Views.Grid.GridView
    ''' <summary>
    ''' The only data store of the grid. Every line, including the blank trailing one, is a row
    ''' here, and the Direction column is computed from Amount by a column expression.
    ''' </summary>
    Private ReadOnly _table As New DataTable("CurrencyEsalCharges")
    ''' <summary>
    ''' One picker dialog, reused by every PickAccount call and disposed together with this panel.
    ''' </summary>
    Private ReadOnly _picker As New FrmSearchTree
    Private ReadOnly _journalLabel As New DevExpress.XtraEditors.LabelControl
    Private ReadOnly _totalsLabel As New DevExpress.XtraEditors.LabelControl
    Private ReadOnly _repoAccount As New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Private ReadOnly _repoPay As New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Private ReadOnly _repoLoad As New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Private ReadOnly _repoCurrency As New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Private ReadOnly _repoRate As New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    ''' <summary>
    ''' Filled once by EnsureCurrencies. It stays an empty table with no columns when there is no
    ''' connection string or the query fails.
    ''' </summary>
    Private _currencies As DataTable
    ''' <summary>
    ''' Last Seq handed out by NewRow. BindLines resets it to 0, so Seq values stay unique in the
    ''' table and only grow until the next bind.
    ''' </summary>
    Private _sequence As Long
    ''' <summary>
    ''' True while BindLines or MoveFocusedLine writes rows in bulk; ViewCellValueChanged,
    ''' UpdateDefaultPay and MarkChanged then do nothing.
    ''' </summary>
    Private _binding As Boolean
    ''' <summary>
    ''' Set by BindLines. A line can be loaded on the cost only on a buy, because IsRowLoadOnCost
    ''' checks this flag first.
    ''' </summary>
    Private _isBuy As Boolean
    ''' <summary>
    ''' Keys the SuggestFor cache and is the parameter of its query.
    ''' </summary>
    Private _sheetID As Long
    ' default counter account for lines without one
    Private _defaultPayTreeID As Long
    Private _defaultPayTreeName As String = ""
    ' quick-add category menu
    Private _categories As DataTable
    Private _categoriesLoaded As Boolean
    ' live amount ink: red while the current input evaluates negative
    Private _amountInkEditor As DevExpress.XtraEditors.BaseEdit
    ''' <summary>
    ''' Color written back to the amount editor when StopAmountInk detaches from it.
    ''' </summary>
    Private _amountNormalInk As Color
    ''' <summary>
    ''' Sheet id that the two cached suggestions below belong to. The start value -1 matches no
    ''' sheet, so the first SuggestFor call always rebuilds the cache.
    ''' </summary>
    Private _suggestCacheSheet As Long = -1
    Private _suggestNegative As KeyValuePair(Of Long, String)
    Private _suggestPositive As KeyValuePair(Of Long, String)
    ' per-currency counter account: an empty 'يُدفع من / يُقبض في' cell of a
    ' foreign line pre-fills with the account of its currency instead of the
    ' default counter account
    Private ReadOnly _payByCurrency As New Dictionary(Of Long, KeyValuePair(Of Long, String))

    ''' <summary>
    ''' Only the map changes here. Lines already in the grid keep their counter account until their
    ''' currency or amount changes or UpdateDefaultPay runs. A currencyId of 0 or less is ignored.
    ''' </summary>
    Public Sub SetCurrencyPay(currencyId As Long, treeID As Long, treeName As String)
        ' per-currency account override (0 = remove the override)
        If currencyId > 0 Then
            If treeID > 0 Then
                ' The name is stored trimmed, with null read as empty. A later call for the same
                ' currency replaces the entry.
                _payByCurrency(currencyId) = New KeyValuePair(Of Long, String)(treeID, If(treeName, "").Trim())
            ElseIf _payByCurrency.ContainsKey(currencyId) Then
                _payByCurrency.Remove(currencyId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drops every override, so foreign lines fall back to the default counter account on their
    ''' next suggestion.
    ''' </summary>
    Public Sub ClearCurrencyPay()
        _payByCurrency.Clear()
    End Sub

    ' suggested 'يُدفع من / يُقبض في' for a line: only a foreign line falls
    ' back to the per-currency account. A line in the base currency takes the
    ' default counter account
    Private Function SuggestedPayFor(row As DataRow) As KeyValuePair(Of Long, String)
        ' Example: base currency 1 and an override of account 40 for currency 2. A line with
        ' CurrID 2 gets 40. A line with CurrID 1, or in a currency that has no override, gets
        ' _defaultPayTreeID.
        Dim currencyId As Long = LongOf(row, "CurrID")
        If IsRowForeign(row) AndAlso _payByCurrency.ContainsKey(currencyId) Then
            Return _payByCurrency(currencyId)
        End If
        Return New KeyValuePair(Of Long, String)(_defaultPayTreeID, _defaultPayTreeName)
    End Function

    ' pushes the updated default onto every line the user has not set by hand
    ' (blank lines always follow the new default)
    Public Sub UpdateDefaultPay(treeID As Long, treeName As String)
        _defaultPayTreeID = treeID
        ' The name is dropped when the id is 0 or less, so a line never shows a counter name
        ' without an account.
        _defaultPayTreeName = If(treeID > 0, treeName, "")
        ' During BindLines the new default is only stored; BindLines writes the rows itself.
        If _binding OrElse IsDisposed Then Return
        For Each row As DataRow In _table.Rows
            ' Hand-set counter accounts on real lines are kept. A blank line is re-suggested even
            ' when its PayTouched flag is set.
            If Not IsBlankLine(row) AndAlso CBool(row("PayTouched")) Then Continue For
            Dim suggested = SuggestedPayFor(row)
            ' Only rows whose account differs are written, so rows that already hold the
            ' suggestion raise no cell change.
            If LongOf(row, "PayTreeID") <> suggested.Key Then
                row("PayTreeID") = suggested.Key
                row("PayTreeName") = If(suggested.Key > 0, suggested.Value, "")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces every row with the given lines. ConnectionString and BaseCurrencyId must be set
    ''' first: the currency list is loaded only once, and rows copy BaseCurrencyId as it stands now.
    ''' </summary>
    Public Sub BindLines(lines As IEnumerable(Of SilaCurrencyEsalChargeLine),
                         isBuy As Boolean, defaultPayTreeID As Long,
                         defaultPayTreeName As String, sheetID As Long)
        _binding = True
        Try
            _isBuy = isBuy
            _sheetID = sheetID
            ' The currency list is loaded on the first bind only. Later binds reuse it even if
            ' ConnectionString has changed since.
            EnsureCurrencies()
            _defaultPayTreeID = defaultPayTreeID
            _defaultPayTreeName = If(defaultPayTreeID > 0, defaultPayTreeName, "")
            ' Clearing the rows and restarting the sequence gives the first bound line Seq 1,
            ' following the order in which the enumeration yields the lines.
            _table.Rows.Clear()
            _sequence = 0
            If lines IsNot Nothing Then
                For Each item As SilaCurrencyEsalChargeLine In lines
                    If item Is Nothing Then Continue For
                    Dim row As DataRow = NewRow()
                    row("TreeID") = item.TreeID
                    row("TreeName") = If(item.TreeName, "")
                    ' A zero amount is stored as null so the cell reads empty. A zero line with no
                    ' account and no note then counts as blank and is dropped by CommitLines.
                    row("Amount") = If(item.Amount = 0D, DirectCast(DBNull.Value, Object), item.Amount)
                    row("LoadOnCost") = item.LoadOnCost
                    ' A saved loaded line counts as set by hand, so a later amount edit will not
                    ' unload it. A saved unloaded line does not count as set, so
                    ' ApplyAmountDefaults may still load it if its amount turns negative on a buy.
                    row("LoadTouched") = item.LoadOnCost
                    row("PayTreeID") = item.PayTreeID
                    row("PayTreeName") = If(item.PayTreeName, "")
                    row("Note") = If(item.Note, "")
                    ' A CurrID of 0 or less falls back to the base currency.
                    row("CurrID") = If(item.CurrID > 0, item.CurrID, BaseCurrencyId)
                    ' a base-currency line carries no rate (the amount IS base);
                    ' a foreign line's saved CurrSarf is multiplicative (× rate
                    ' = base) and carries over unchanged
                    row("CurrSarf") = If(SilaCurrencyEsalChargeService.IsForeign(item, BaseCurrencyId), CObj(item.CurrSarf), CObj(1D))
                    ' Every saved line keeps its saved counter account, because UpdateDefaultPay
                    ' and currency changes skip touched rows.
                    row("PayTouched") = True
                Next
            End If
            ' The load column is hidden on a sell, and IsRowLoadOnCost ignores the flag there as
            ' well.
            _view.Columns("LoadOnCost").Visible = isBuy
        Finally
            _binding = False
        End Try
        ' Runs after _binding has dropped. In read-only mode blank rows are removed; otherwise
        ' exactly one trailing blank line is ensured. LinesChanged is not raised for a bind.
        If Not ReadOnlyMode Then EnsureTrailingBlankLine() Else RemoveBlankRows()
        RefreshSummary()
    End Sub

    ' flushes an active editor into the table and returns the user lines
    Public Function CommitLines() As List(Of SilaCurrencyEsalChargeLine)
        ' Closing and posting the editor first makes a value that is still being typed reach the
        ' table. This is skipped when the grid has no window handle yet.
        If Not IsDisposed AndAlso _grid.IsHandleCreated Then
            _view.CloseEditor()
            _view.UpdateCurrentRow()
        End If
        Dim result As New List(Of SilaCurrencyEsalChargeLine)()
        Dim order As Integer = 0
        For Each row As DataRow In UserRows()
            ' Blank lines, including the trailing one, are skipped, so SortOrder counts only the
            ' real lines, 1, 2, 3 and so on, in Seq order.
            If IsBlankLine(row) Then Continue For
            order += 1
            ' Amount keeps its sign. CurrSarf is 1 for a base-currency line and 0 for a foreign
            ' line with no rate. CurrName is looked up in the currency list and is empty when the
            ' currency is not found.
            result.Add(New SilaCurrencyEsalChargeLine With {
                .SortOrder = order,
                .Amount = AmountOf(row),
                .TreeID = LongOf(row, "TreeID"),
                .PayTreeID = LongOf(row, "PayTreeID"),
                .LoadOnCost = IsRowLoadOnCost(row), .Note = Convert.ToString(row("Note"), System.Globalization.CultureInfo.CurrentCulture).Trim(),
                .CurrID = LongOf(row, "CurrID"),
                .CurrSarf = RateOf(row),
                .CurrName = CurrencyNameOf(LongOf(row, "CurrID")),
                .TreeName = Convert.ToString(row("TreeName"), System.Globalization.CultureInfo.CurrentCulture).Trim(),
                .PayTreeName = Convert.ToString(row("PayTreeName"), System.Globalization.CultureInfo.CurrentCulture).Trim()})
        Next
        Return result
    End Function

    ''' <summary>
    ''' Base-currency total of the negative (outgoing) lines; foreign lines
    ''' count at their base value (amount × rate).
    ''' </summary>
    Public ReadOnly Property OutTotal As Decimal
        Get
            ' Both totals are positive numbers. Example: lines of -100 in the base currency and
            ' -10 in a foreign currency at rate 3.5 give 100 + 35 = 135.
            Dim total As Decimal = 0D
            For Each row As DataRow In UserRows()
                If AmountOf(row) < 0D Then total += BaseAmountOfRow(row)
            Next
            Return total
        End Get
    End Property

    ''' <summary>
    ''' Same summing as OutTotal, but for amounts above zero. Blank rows add nothing because their
    ''' amount reads as 0.
    ''' </summary>
    Public ReadOnly Property InTotal As Decimal
        Get
            Dim total As Decimal = 0D
            For Each row As DataRow In UserRows()
                If AmountOf(row) > 0D Then total += BaseAmountOfRow(row)
            Next
            Return total
        End Get
    End Property

    ''' <summary>
    ''' Amount the loaded lines add to the cost of the purchased currency:
    ''' negative loaded lines add their base value, positive loaded lines
    ''' subtract it.
    ''' </summary>
    Public Function LoadedAdjustment() As Decimal
        ' Example on a buy: a loaded line of -20 and a loaded line of +5, both in the base
        ' currency, give 20 − 5 = 15. Unloaded lines add nothing, and on a sell no line is loaded,
        ' so the result is 0.
        Dim total As Decimal = 0D
        For Each row As DataRow In UserRows()
            If IsBlankLine(row) Then Continue For
            ' base value (amount × rate) so foreign lines count in the base currency
            Dim amount As Decimal = AmountOf(row)
            If IsRowLoadOnCost(row) Then
                If amount < 0D Then
                    total += BaseAmountOfRow(row)
                ElseIf amount > 0D Then
                    total -= BaseAmountOfRow(row)
                End If
            End If
        Next
        Return total
    End Function

    Public Function TotalsText() As String
        Dim loaded As Decimal = LoadedAdjustment()
        ' All numbers are formatted with three decimals in the current culture. The loaded part is
        ' appended only when it is not zero.
        Dim text As String = "خارج " & OutTotal.ToString("n3", System.Globalization.CultureInfo.CurrentCulture) & " | داخل " & InTotal.ToString("n3", System.Globalization.CultureInfo.CurrentCulture)
        If loaded <> 0D Then
            text &= " | محمَّل على التكلفة " & loaded.ToString("n3", System.Globalization.CultureInfo.CurrentCulture)
        End If
        Return text
    End Function

    ''' <summary>
    ''' Builds the table before the columns so the grid can bind to it, wires the view and
    ''' repository events, and attaches the optional quick actions. Nothing is read from the
    ''' database here; the currency list waits for BindLines.
    ''' </summary>
    Public Sub New()
        ' fixed pixel font — the grid must NOT scale with Windows DPI
        ' (a scaled font pushes text onto a second line in the row)
        BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        RightToLeft = System.Windows.Forms.RightToLeft.Yes
        BuildTable()

        _grid.Dock = DockStyle.Fill
        _grid.Name = "ChargeGridControl"
        _view.Name = "ChargeGridView"
        _grid.MainView = _view
        _grid.ViewCollection.Add(_view)

        ' no group panel, no row indicator, no focused-cell frame,
        ' no grouping or column moving
        _view.OptionsView.ShowGroupPanel = False
        _view.OptionsView.ShowIndicator = False
        _view.OptionsSelection.EnableAppearanceFocusedCell = False
        _view.OptionsCustomization.AllowGroup = False
        _view.OptionsCustomization.AllowColumnMoving = False
        ' With MouseDownFocused, a click opens the editor only on a cell that already has focus;
        ' the first click just focuses it.
        _view.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseDownFocused
        _view.OptionsView.ShowAutoFilterRow = False
        _view.OptionsDetail.EnableDetailToolTip = False
        _view.Appearance.HeaderPanel.Font = New Font("Segoe UI", 9.0F)
        _view.Appearance.HeaderPanel.Options.UseFont = True
        _view.Appearance.Row.Font = New Font("Segoe UI", 9.0F)
        _view.Appearance.Row.Options.UseFont = True
        _view.RowHeight = 24

        BuildColumns()
        ' the grid lists the rows in Seq order
        _table.DefaultView.Sort = "Seq ASC"
        _grid.DataSource = _table
        Controls.Add(_grid)

        ' the two labels sit below the grid as docked bars
        _totalsLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        _journalLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        _totalsLabel.Dock = DockStyle.Bottom
        _totalsLabel.Height = 18
        _totalsLabel.Font = New Font("Segoe UI", 9.0F, FontStyle.Bold)
        _totalsLabel.Appearance.Options.UseFont = True
        _journalLabel.Dock = DockStyle.Bottom
        _journalLabel.Height = 18
        _journalLabel.Font = New Font("Segoe UI", 9.0F)
        _journalLabel.Appearance.Options.UseFont = True
        Controls.Add(_journalLabel)
        Controls.Add(_totalsLabel)
        ' Docked controls are laid out from the back of the z-order to the front. Bringing the
        ' Fill grid to the front makes it take only the space the two bottom labels leave.
        _grid.BringToFront()

        AddHandler _view.ShowingEditor, AddressOf ViewShowingEditor
        ' One validating handler serves both the Amount and the CurrSarf columns.
        AddHandler _view.ValidatingEditor, AddressOf ValidateAmountEditor
        AddHandler _view.InvalidValueException, AddressOf InvalidAmountEditor
        AddHandler _view.ShownEditor, AddressOf ViewShownEditor
        AddHandler _view.HiddenEditor, AddressOf ViewHiddenEditor
        AddHandler _view.CellValueChanged, AddressOf ViewCellValueChanged
        AddHandler _view.RowCellStyle, AddressOf ViewRowCellStyle
        AddHandler _view.CustomColumnDisplayText, AddressOf ViewCustomColumnDisplayText
        AddHandler _view.KeyPress, AddressOf ViewKeyPress
        AddHandler _view.FocusedRowChanged, AddressOf ViewFocusedRowChanged

        ' The account cell has three buttons: Combo opens the category menu, Ellipsis opens the
        ' picker and Delete clears the account. AccountButtonClick tells them apart by Kind.
        _repoAccount.Buttons.Clear()
        _repoAccount.Buttons.Add(New EditorButton(ButtonPredefines.Combo))
        _repoAccount.Buttons.Add(New EditorButton(ButtonPredefines.Ellipsis))
        _repoAccount.Buttons.Add(New EditorButton(ButtonPredefines.Delete))
        AddHandler _repoAccount.ButtonClick, AddressOf AccountButtonClick
        ' Typing inside the account cell editor goes through the same handler as typing on the
        ' view, so it also starts the picker.
        AddHandler _repoAccount.KeyPress, AddressOf ViewKeyPress

        _repoCurrency.ValueMember = "CurrID"
        _repoCurrency.DisplayMember = "CurrName"
        _repoCurrency.ShowHeader = False
        _repoCurrency.ShowFooter = False
        _repoCurrency.NullText = ""
        ' With the text editor hidden, a currency can only be chosen from the list, not typed.
        _repoCurrency.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        _repoCurrency.Columns.Add(New LookUpColumnInfo("CurrName", "العملة"))
        ' The four-decimal mask matches the rounding done in ValidateAmountEditor and
        ' ApplyCurrencyRate.
        _repoRate.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        _repoRate.Mask.EditMask = "n4"
        _repoRate.Mask.UseMaskAsDisplayFormat = True

        ' The counter-account cell has no Combo button, so it has no category menu.
        _repoPay.Buttons.Clear()
        _repoPay.Buttons.Add(New EditorButton(ButtonPredefines.Ellipsis))
        _repoPay.Buttons.Add(New EditorButton(ButtonPredefines.Delete))
        AddHandler _repoPay.ButtonClick, AddressOf PayButtonClick
        ' quick-add / quick-create on the account column
        Try
            ' The delegate lets the quick actions read the account of the row they work on. An
            ' exception while attaching is swallowed.
            SilaAccountQuickActions.AttachGrid(_view, "TreeID", "TreeName", Function(rowHandle) QuickActionContextOf(rowHandle), Nothing)
        Catch
            ' the quick actions are optional; the grid works without them
        End Try
    End Sub

    ''' <summary>
    ''' Runs before any in-cell editor opens. Every cell stays locked in read-only mode or when no
    ''' data row is focused.
    ''' </summary>
    Private Sub ViewShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Dim row As DataRow = _view.GetFocusedDataRow()
        If ReadOnlyMode OrElse row Is Nothing Then
            e.Cancel = True
        ElseIf _view.FocusedColumn IsNot Nothing Then
            Select Case _view.FocusedColumn.FieldName
                ' 'اسم الحساب' is not editable on a line loaded on the cost
                Case "TreeName"
                    ' The account of a loaded line is displayed as fixed text, so editing it is
                    ' blocked.
                    If IsRowLoadOnCost(row) Then e.Cancel = True
                ' 'دخول / خروج' is derived from the amount sign — never a cell
                ' the user edits
                Case "Direction"
                    e.Cancel = True
                Case "CurrSarf"
                    ' A base-currency line always uses rate 1, so its rate cell stays closed.
                    If Not IsRowForeign(row) Then e.Cancel = True
            End Select
        End If
    End Sub

    Private Sub ValidateAmountEditor(sender As Object, e As BaseContainerValidateEditorEventArgs)
        ' the exchange-rate cell: empty clears the rate, positive values only
        If _view.FocusedColumn IsNot Nothing AndAlso _view.FocusedColumn.FieldName = "CurrSarf" Then
            ' Examples: "3.67255" is stored as 3.6726; "0", "-2" and "abc" are rejected with the
            ' error text; an empty cell becomes null.
            Dim text As String = Convert.ToString(e.Value, System.Globalization.CultureInfo.CurrentCulture).Trim()
            Dim rate As Decimal
            If text = "" Then
                e.Value = DBNull.Value
            ElseIf Not Decimal.TryParse(text, System.Globalization.NumberStyles.Number,
                                        System.Globalization.CultureInfo.CurrentCulture, rate) OrElse rate <= 0D Then
                e.Valid = False
                e.ErrorText = "اكتب سعر صرف أكبر من صفر."
            Else
                ' one canonical way to write the rate, whatever was typed
                e.Value = Decimal.Round(rate, 4, MidpointRounding.AwayFromZero)
            End If
            Return
        End If
        ' Columns other than Amount and CurrSarf pass through unchanged.
        If _view.FocusedColumn Is Nothing OrElse _view.FocusedColumn.FieldName <> "Amount" Then Return
        Dim value As Object = e.Value
        ' An empty amount is stored as null rather than 0, so the line can still count as blank.
        If Convert.ToString(value, System.Globalization.CultureInfo.CurrentCulture).Trim() = "" Then
            e.Value = DBNull.Value
            Return
        End If
        Dim amount As Decimal = 0D
        Dim errorText As String = ""
        ' FrmFinancialVoucher.TryAmountExpression decides the value. Its decimal result, not the
        ' typed text, is stored, and its error text is shown when it fails.
        If Not FrmFinancialVoucher.TryAmountExpression(value, amount, errorText) Then
            e.Valid = False
            e.ErrorText = errorText
        Else
            e.Value = amount
        End If
    End Sub

    ''' <summary>
    ''' A rejected amount or rate keeps the editor open instead of dumping the
    ''' last good value back into the cell — the operator sees and fixes the
    ''' typed text.
    ''' </summary>
    Private Sub InvalidAmountEditor(sender As Object, e As InvalidValueExceptionEventArgs)
        If _view.FocusedColumn Is Nothing Then Return
        If _view.FocusedColumn.FieldName <> "Amount" AndAlso _view.FocusedColumn.FieldName <> "CurrSarf" Then Return
        ' NoAction keeps the editor open with the rejected text still in it, so the operator can
        ' correct it.
        CType(e, ExceptionEventArgs).ExceptionMode = DevExpress.XtraEditors.Controls.ExceptionMode.NoAction
    End Sub

    ''' <summary>
    ''' The Amount active editor renders LTR so multi-term arithmetic (1+2/3
    ''' -10/6) reads left to right like a plain keyboard. Tints the live input
    ''' red while it evaluates negative.
    ''' </summary>
    Private Sub ViewShownEditor(sender As Object, e As EventArgs)
        ' Detaches from any earlier editor first, so only one editor is tracked at a time.
        StopAmountInk()
        If _view.FocusedColumn Is Nothing OrElse _view.FocusedColumn.FieldName <> "Amount" Then Return
        ' The editor is kept so that StopAmountInk can unhook it when the editor closes or the
        ' panel is disposed.
        _amountInkEditor = _view.ActiveEditor
        If _amountInkEditor Is Nothing Then Return
        _amountInkEditor.RightToLeft = System.Windows.Forms.RightToLeft.No
        ' the normal ink is restored when the editor closes
        _amountNormalInk = VelratoWorkspaceThemeHelper.WindowTextColor
        AddHandler _amountInkEditor.TextChanged, AddressOf UpdateAmountInk
        AddHandler _amountInkEditor.EditValueChanged, AddressOf UpdateAmountInk
        ' Colors any text already in the editor right away, before the first keystroke.
        UpdateAmountInk(Nothing, EventArgs.Empty)
    End Sub

    Private Sub ViewHiddenEditor(sender As Object, e As EventArgs)
        StopAmountInk()
    End Sub

    ''' <summary>
    ''' Called when the editor hides and on Dispose. A second call does nothing because the field is
    ''' cleared at the end.
    ''' </summary>
    Private Sub StopAmountInk()
        If _amountInkEditor Is Nothing Then Return
        RemoveHandler _amountInkEditor.TextChanged, AddressOf UpdateAmountInk
        RemoveHandler _amountInkEditor.EditValueChanged, AddressOf UpdateAmountInk
        If Not _amountInkEditor.IsDisposed Then _amountInkEditor.ForeColor = _amountNormalInk
        _amountInkEditor = Nothing
    End Sub

    Private Sub UpdateAmountInk(sender As Object, e As EventArgs)
        If _amountInkEditor Is Nothing OrElse _amountInkEditor.IsDisposed Then Return
        ' Left-to-right marks (U+200E) are removed before the sign check.
        Dim text As String = _amountInkEditor.Text.Replace(ChrW(&H200E), "").Trim()
        ' A leading or trailing minus counts as negative even before the expression is complete,
        ' as in "-" or "50-". Otherwise the whole text must evaluate below zero: "10-30" gives -20
        ' and turns red, "30-10" stays normal.
        Dim negative As Boolean = text.StartsWith("-", StringComparison.Ordinal) OrElse text.EndsWith("-", StringComparison.Ordinal)
        If Not negative Then
            Dim value As Decimal = 0D
            Dim errorText As String = ""
            negative = FrmFinancialVoucher.TryAmountExpression(text, value, errorText) AndAlso value < 0D
        End If
        _amountInkEditor.ForeColor = If(negative, Color.Red, _amountNormalInk)
    End Sub

    ' a negative (outgoing) line reads red in the amount and direction cells,
    ' every other line in the normal window text color
    Private Sub ViewRowCellStyle(sender As Object, e As RowCellStyleEventArgs)
        If e.Column Is Nothing Then Return
        Select Case e.Column.FieldName
            Case "Amount", "Direction"
                Dim row As DataRow = _view.GetDataRow(e.RowHandle)
                ' A row without an amount reads as 0 and keeps the normal color.
                Dim expense As Boolean = row IsNot Nothing AndAlso AmountOf(row) < 0D
                e.Appearance.ForeColor = If(expense, Color.Red, VelratoWorkspaceThemeHelper.WindowTextColor)
                e.Appearance.Options.UseForeColor = True
        End Select
    End Sub

    Private Sub ViewCustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs)
        ' Only the displayed text changes; the stored TreeName of a loaded line stays as it was.
        ' The list index is mapped to a row handle because the view is sorted.
        If e.Column Is Nothing OrElse e.Column.FieldName <> "TreeName" OrElse e.ListSourceRowIndex < 0 Then Return
        Dim row As DataRow = _view.GetDataRow(_view.GetRowHandle(e.ListSourceRowIndex))
        If row IsNot Nothing AndAlso IsRowLoadOnCost(row) Then
            e.DisplayText = "تكلفة العملة المشتراة"
        End If
    End Sub

    ' ---- layout ----

    Private Sub BuildTable()
        ' Seq is the line order used by both the view sort and UserRows.
        _table.Columns.Add("Seq", GetType(Long))
        _table.Columns.Add("TreeID", GetType(Long))
        _table.Columns.Add("TreeName", GetType(String))
        ' Decimal (not Double): the full precision stays through eval/format so
        ' operator chains never accumulate float drift
        _table.Columns.Add("Amount", GetType(Decimal))
        ' 'دخول / خروج' derives from the amount sign: a passive label that can
        ' never fight the amount input
        _table.Columns.Add("Direction", GetType(String),
                           "IIF(IsNull(Amount,0)<0, 'خروج', IIF(IsNull(Amount,0)>0, 'دخول',''))")
        _table.Columns.Add("LoadOnCost", GetType(Boolean))
        ' LoadTouched and PayTouched record a value set by hand. While they are False,
        ' ApplyAmountDefaults and the default updates may rewrite LoadOnCost and the counter
        ' account.
        _table.Columns.Add("LoadTouched", GetType(Boolean))
        _table.Columns.Add("PayTreeID", GetType(Long))
        _table.Columns.Add("PayTreeName", GetType(String))
        _table.Columns.Add("Note", GetType(String))
        _table.Columns.Add("CurrID", GetType(Long))
        ' multiplicative rate: foreign amount × rate = base amount
        _table.Columns.Add("CurrSarf", GetType(Decimal))
        ' Set on saved lines, on a counter account picked or cleared by hand, and read by
        ' UpdateDefaultPay, ViewCellValueChanged and ApplyAmountDefaults.
        _table.Columns.Add("PayTouched", GetType(Boolean))
    End Sub

    ''' <summary>
    ''' Each AddColumn call appends after the columns already added, so the call order here is the
    ''' column order.
    ''' </summary>
    Private Sub BuildColumns()
        ' column order: اسم الحساب, المبلغ, العملة, سعر الصرف, دخول / خروج,
        ' تحميل على التكلفة, يُدفع من / يُقبض في, البيان
        Dim iTreeName As DevExpress.XtraGrid.Columns.GridColumn = AddColumn("TreeName", "اسم الحساب", 160)
        iTreeName.ColumnEdit = _repoAccount
        iTreeName.OptionsColumn.AllowFocus = True
        Dim iAmount As DevExpress.XtraGrid.Columns.GridColumn = AddColumn("Amount", "المبلغ", 95)
        iAmount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        iAmount.DisplayFormat.FormatString = "n3"
        Dim iCurrency As DevExpress.XtraGrid.Columns.GridColumn = AddColumn("CurrID", "العملة", 75)
        iCurrency.ColumnEdit = _repoCurrency
        Dim iRate As DevExpress.XtraGrid.Columns.GridColumn = AddColumn("CurrSarf", "سعر الصرف", 75)
        iRate.ColumnEdit = _repoRate
        iRate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        iRate.DisplayFormat.FormatString = "n4"
        Dim iDirection As DevExpress.XtraGrid.Columns.GridColumn = AddColumn("Direction", "دخول / خروج", 75)
        iDirection.OptionsColumn.ReadOnly = True
        iDirection.OptionsColumn.AllowEdit = False
        iDirection.OptionsColumn.AllowFocus = False
        Dim iLoad As DevExpress.XtraGrid.Columns.GridColumn = AddColumn("LoadOnCost", "تحميل على تكلفة العملة", 145)
        iLoad.ColumnEdit = _repoLoad
        Dim iPay As DevExpress.XtraGrid.Columns.GridColumn = AddColumn("PayTreeName", "يُدفع من / يُقبض في", 160)
        iPay.ColumnEdit = _repoPay
        Dim iNote As DevExpress.XtraGrid.Columns.GridColumn = AddColumn("Note", "البيان", 140)
        iNote.OptionsColumn.AllowFocus = True
    End Sub

    Private Function AddColumn(fieldName As String, caption As String, width As Integer) As DevExpress.XtraGrid.Columns.GridColumn
        Dim col As DevExpress.XtraGrid.Columns.GridColumn = _view.Columns.AddField(fieldName)
        col.Visible = True
        ' The current count of visible columns is the next free position, so each new column goes
        ' after the earlier ones.
        col.VisibleIndex = _view.VisibleColumns.Count
        col.Caption = caption
        col.MinWidth = 60
        col.Width = width
        col.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        SilaGridAlignment.CenterColumn(col)
        Return col
    End Function

    ' ---- data plumbing ----

    Private Function UserRows() As List(Of DataRow)
        ' Returns a sorted copy, so callers such as RemoveBlankRows and DeleteFocusedLine can
        ' remove rows from the table while walking it. The Seq order matches the view sort.
        Return (From row As DataRow In _table.Rows.Cast(Of DataRow)() Order By LongOf(row, "Seq")).ToList()
    End Function

    ' current row of the charge grid
    Private Function FocusedLine() As DataRow
        Dim row As DataRow = _view.GetFocusedDataRow()
        Return If(row Is Nothing, Nothing, row)
    End Function

    ''' <summary>
    ''' A null amount reads as 0, so empty cells and blank lines act as zero in the totals and sign
    ''' checks.
    ''' </summary>
    Private Shared Function AmountOf(row As DataRow) As Decimal
        If row Is Nothing OrElse row("Amount") Is DBNull.Value Then Return 0D
        Return Convert.ToDecimal(row("Amount"), System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Function LongOf(row As DataRow, field As String) As Long
        If row Is Nothing OrElse row(field) Is DBNull.Value Then Return 0
        Return Convert.ToInt64(row(field), System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ' a line counts foreign unless its currency IS the firm's base (or none)
    Private Function IsRowForeign(row As DataRow) As Boolean
        Dim currencyId As Long = LongOf(row, "CurrID")
        ' Example with base currency 1: CurrID 1 is not foreign, CurrID 2 is, and a null CurrID is
        ' not. If BaseCurrencyId is 0, every line that has a currency counts as foreign.
        Return currencyId > 0 AndAlso currencyId <> BaseCurrencyId
    End Function

    Private Function RateOf(row As DataRow) As Decimal
        ' A base-currency line always counts at rate 1. A foreign line with a null rate gives 0,
        ' so its base value adds nothing to the totals until a rate is entered.
        If Not IsRowForeign(row) Then Return 1D
        If row("CurrSarf") Is DBNull.Value Then Return 0D
        Return Convert.ToDecimal(row("CurrSarf"), System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ' the line's base-currency amount (|amount| × rate) — what the totals sum
    Private Function BaseAmountOfRow(row As DataRow) As Decimal
        ' Example: an amount of -250.5 at rate 3.75 gives 939.375. The sign is dropped, so callers
        ' decide by the sign of AmountOf.
        Return Decimal.Round(Math.Abs(AmountOf(row)) * RateOf(row), 3, MidpointRounding.AwayFromZero)
    End Function

    Private Sub EnsureCurrencies()
        ' Runs once per panel. After the first call a table exists even if loading failed or there
        ' was no connection string, so later calls never retry. Only currencies not flagged as
        ' deleted are read, ordered by id.
        If _currencies IsNot Nothing Then Return
        _currencies = New DataTable("Currencies")
        Try
            If Not String.IsNullOrWhiteSpace(ConnectionString) Then
                Using adapter As New System.Data.SqlClient.SqlDataAdapter(
                    "SELECT CONVERT(bigint, CurrID) AS CurrID, ISNULL(CurrName, N'') AS CurrName, ISNULL(CurrSarf, 0) AS CurrSarf FROM dbo.TblCurrency WHERE ISNULL(Del, 0) <> 1 ORDER BY CurrID",
                    ConnectionString)
                    adapter.Fill(_currencies)
                End Using
            End If
        Catch
            ' the currency list backs the currency/rate grid columns
        End Try
        ' The lookup is bound in every case, possibly to an empty list.
        _repoCurrency.DataSource = _currencies
    End Sub

    Private Function CurrencyRowOf(currencyId As Long) As DataRow
        ' A linear scan. Returns Nothing for an id of 0 or less, or when the list failed to load
        ' and has no CurrID column.
        If _currencies Is Nothing OrElse currencyId <= 0 OrElse Not _currencies.Columns.Contains("CurrID") Then Return Nothing
        For Each r As DataRow In _currencies.Rows
            If Convert.ToInt64(r("CurrID"), System.Globalization.CultureInfo.InvariantCulture) = currencyId Then Return r
        Next
        Return Nothing
    End Function

    Private Function CurrencyNameOf(currencyId As Long) As String
        Dim row As DataRow = CurrencyRowOf(currencyId)
        Return If(row Is Nothing, "", Convert.ToString(row("CurrName"), System.Globalization.CultureInfo.CurrentCulture).Trim())
    End Function

    ' a foreign currency prefills the exchange rate on the line; the rate is
    ' multiplicative (foreignAmount × rate = base amount); a base-currency line
    ' collapses the stored rate to 1
    Private Sub ApplyCurrencyRate(row As DataRow)
        ' Called after the currency changes, and it overwrites any rate the user typed earlier.
        If Not IsRowForeign(row) Then
            row("CurrSarf") = 1D
            Return
        End If
        Dim currencyRow As DataRow = CurrencyRowOf(LongOf(row, "CurrID"))
        Dim rate As Decimal = If(currencyRow Is Nothing, 0D, Convert.ToDecimal(currencyRow("CurrSarf"), System.Globalization.CultureInfo.InvariantCulture))
        ' The rate from the currency list is rounded to four places. A list rate of 0 or less, or
        ' a currency not in the list, leaves the rate null, so RateOf gives 0 until a rate is
        ' typed.
        row("CurrSarf") = If(rate > 0D, CObj(Decimal.Round(rate, 4, MidpointRounding.AwayFromZero)), DBNull.Value)
    End Sub

    Private Function IsRowLoadOnCost(row As DataRow) As Boolean
        ' A loaded flag left on a row is ignored on a sell.
        Return _isBuy AndAlso row("LoadOnCost") IsNot DBNull.Value AndAlso CBool(row("LoadOnCost"))
    End Function

    Private Function IsBlankLine(row As DataRow) As Boolean
        If row Is Nothing Then Return True
        ' The counter account, currency and rate do not count. A line holding only those is still
        ' blank: CommitLines skips it, read-only mode removes it, and it can serve as the trailing
        ' line.
        If LongOf(row, "TreeID") <> 0 OrElse AmountOf(row) <> 0D Then Return False
        Return Convert.ToString(row("Note"), System.Globalization.CultureInfo.CurrentCulture).Trim() = ""
    End Function

    Private Function NewRow() As DataRow
        ' The row is added to the table at once, at the end of the Seq order. It takes the default
        ' counter account, the base currency (or null when the base is unknown), rate 1, and both
        ' touched flags cleared.
        Dim row As DataRow = _table.NewRow()
        _sequence += 1
        row("Seq") = _sequence
        row("TreeID") = 0L
        row("TreeName") = ""
        row("Amount") = DBNull.Value
        row("LoadOnCost") = False
        row("LoadTouched") = False
        row("PayTreeID") = _defaultPayTreeID
        row("PayTreeName") = If(_defaultPayTreeID > 0, _defaultPayTreeName, "")
        row("Note") = ""
        row("CurrID") = If(BaseCurrencyId > 0, CObj(BaseCurrencyId), DBNull.Value)
        row("CurrSarf") = 1D
        row("PayTouched") = False
        _table.Rows.Add(row)
        Return row
    End Function

    Private Sub EnsureTrailingBlankLine()
        Dim rows As List(Of DataRow) = UserRows()
        ' Example: rows [A, blank] add nothing; rows [A, B] get a blank line; an empty table gets
        ' one. Only the last row is checked, so a blank row earlier in the order does not count.
        If rows.Count = 0 OrElse Not IsBlankLine(rows(rows.Count - 1)) Then NewRow()
    End Sub

    Private Sub RemoveBlankRows()
        For Each row As DataRow In UserRows()
            ' Walking the copy from UserRows keeps the removals from disturbing the loop.
            If IsBlankLine(row) Then _table.Rows.Remove(row)
        Next
    End Sub

    Private Sub MarkChanged()
        ' The common last step of every user edit; it does nothing while rows are bound in bulk or
        ' after disposal.
        If _binding OrElse IsDisposed Then Return
        If Not ReadOnlyMode Then EnsureTrailingBlankLine()
        RefreshSummary()
        RaiseEvent LinesChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub ViewCellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        ' Negative handles belong to special view rows that have no data row behind them.
        If _binding OrElse e.RowHandle < 0 Then Return
        Dim row As DataRow = _view.GetDataRow(e.RowHandle)
        If row Is Nothing Then Return
        ' Once the checkbox is used, amount edits stop re-deriving the load flag.
        If e.Column.FieldName = "LoadOnCost" Then row("LoadTouched") = True
        If e.Column.FieldName = "CurrID" Then
            ApplyCurrencyRate(row)
            ' the pay-account default follows the currency (a per-currency
            ' account for foreign lines) while the user hasn't set one
            If Not CBool(row("PayTouched")) Then
                Dim pay = SuggestedPayFor(row)
                row("PayTreeID") = pay.Key
                row("PayTreeName") = If(pay.Key > 0, pay.Value, "")
            End If
        End If
        ' Amount defaults are filled before MarkChanged, so the summary already shows the filled
        ' values.
        If e.Column.FieldName = "Amount" Then ApplyAmountDefaults(row)
        MarkChanged()
    End Sub

    ' a freshly valued charge row: an empty counter account not set by hand
    ' takes the suggested one; an empty account takes the one last used for
    ' the same amount sign on this sheet; unless set by hand, a negative
    ' line of a buy is loaded on the cost
    Private Sub ApplyAmountDefaults(row As DataRow)
        Dim amount As Decimal = AmountOf(row)
        Dim pay = SuggestedPayFor(row)
        ' Only an empty counter account is filled here; a non-empty one that was never set by hand
        ' is left as it is.
        If LongOf(row, "PayTreeID") <= 0 AndAlso Not CBool(row("PayTouched")) AndAlso pay.Key > 0 Then
            row("PayTreeID") = pay.Key
            row("PayTreeName") = pay.Value
        End If
        ' An account is suggested only for a row with no account and a nonzero amount. SuggestFor
        ' may query the database once per sheet.
        If LongOf(row, "TreeID") = 0 AndAlso amount <> 0D Then
            Dim suggestion = SuggestFor(amount < 0D)
            If suggestion.Key > 0 Then
                row("TreeID") = suggestion.Key
                row("TreeName") = suggestion.Value
            End If
        End If
        ' Re-derived on every amount change until the user uses the checkbox. Example on a buy:
        ' -30 loads the line; changing it to +30 unloads it again.
        If Not CBool(row("LoadTouched")) Then row("LoadOnCost") = _isBuy AndAlso amount < 0D
    End Sub

    Private Function QuickActionContextOf(rowHandle As Integer) As SilaAccountQuickActionContext
        Dim row As DataRow = _view.GetDataRow(rowHandle)
        ' The focused column picks the pair: the counter account when the pay column is focused,
        ' the account otherwise. With no row, only Owner is set.
        Dim context As New SilaAccountQuickActionContext With {.Owner = FindForm()}
        If row IsNot Nothing Then
            If _view.FocusedColumn IsNot Nothing AndAlso _view.FocusedColumn.FieldName = "PayTreeName" Then
                context.TreeID = LongOf(row, "PayTreeID")
                context.TreeName = Convert.ToString(row("PayTreeName"), System.Globalization.CultureInfo.CurrentCulture).Trim()
            Else
                context.TreeID = LongOf(row, "TreeID")
                context.TreeName = Convert.ToString(row("TreeName"), System.Globalization.CultureInfo.CurrentCulture).Trim()
            End If
        End If
        Return context
    End Function

    Private Sub AccountButtonClick(sender As Object, e As ButtonPressedEventArgs)
        Dim row As DataRow = FocusedLine()
        If row Is Nothing OrElse ReadOnlyMode Then Return
        ' The editor is closed before the row changes, so it cannot write its old value back
        ' afterwards.
        _view.CloseEditor()
        Select Case e.Button.Kind
            Case ButtonPredefines.Combo
                ShowCategoryMenu(row, "TreeID", "TreeName")
            Case ButtonPredefines.Delete
                ' Clearing the account sets no flag, so the next amount change may suggest one
                ' again.
                row("TreeID") = 0L
                row("TreeName") = ""
                MarkChanged()
            Case Else
                PickAccount(row, "TreeID", "TreeName", Nothing)
        End Select
    End Sub

    Private Sub PayButtonClick(sender As Object, e As ButtonPressedEventArgs)
        Dim row As DataRow = FocusedLine()
        If row Is Nothing OrElse ReadOnlyMode Then Return
        _view.CloseEditor()
        Select Case e.Button.Kind
            Case ButtonPredefines.Delete
                row("PayTreeID") = 0L
                row("PayTreeName") = ""
                ' A counter account cleared by hand is marked as touched, so currency changes
                ' leave it empty. On a blank line UpdateDefaultPay still refills it.
                row("PayTouched") = True
                MarkChanged()
            Case Else
                ' setting by hand also stops the live pay-account default
                If PickAccount(row, "PayTreeID", "PayTreeName", Nothing) Then
                    row("PayTouched") = True
                End If
        End Select
    End Sub

    Private Function PickAccount(row As DataRow, idField As String, nameField As String, initialText As String) As Boolean
        ' Returns True only after a choice has been written to the row. Callers use the result to
        ' move focus or to mark the counter account as set by hand.
        If row Is Nothing OrElse ReadOnlyMode Then Return False
        ' only leaf accounts (accounts without children) can be picked
        _picker.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        _picker.ChildOnly = False
        _picker.RememberStateKey = "FrmCurrencyEsal.Charges"
        If initialText IsNot Nothing Then _picker.InitialSearchText = initialText
        ' Modal; the method continues only after the dialog closes.
        _picker.ShowDialog(FindForm())
        ' Reset so the next opening starts without search text.
        _picker.InitialSearchText = Nothing
        ' Read-only mode is checked again because it may have changed while the dialog was open. A
        ' TreeID of 0 means nothing was chosen.
        If ReadOnlyMode OrElse _picker.TreeID = 0 Then Return False
        row(idField) = _picker.TreeID
        row(nameField) = _picker.TreeName
        MarkChanged()
        Return True
    End Function

    Private Sub ViewKeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
        ' Typing a letter or digit on the account cell opens the picker, seeded with that
        ' character, instead of typing into the cell.
        If _view.FocusedColumn Is Nothing OrElse _view.FocusedColumn.FieldName <> "TreeName" Then Return
        If Not Char.IsLetterOrDigit(e.KeyChar) Then Return
        Dim row As DataRow = FocusedLine()
        ' a line loaded on the cost keeps its account: typing opens no picker
        If row Is Nothing OrElse ReadOnlyMode OrElse IsRowLoadOnCost(row) Then Return
        ' The key is marked handled so it never reaches the cell.
        e.Handled = True
        Dim letter As String = e.KeyChar.ToString()
        ' BeginInvoke delays the modal picker until the current key event is done. The focused
        ' line is read again at that point, since focus may have moved.
        BeginInvoke(New Action(
            Sub()
                Dim target As DataRow = FocusedLine()
                If target Is Nothing Then Return
                ' close the grid's own editor before the picker opens
                _view.CloseEditor()
                If PickAccount(target, "TreeID", "TreeName", letter) Then
                    ' After a pick, focus moves to the next Enter field, Amount.
                    FocusLine(target, NextEnterColumn(_view.Columns.ColumnByFieldName("TreeName")))
                End If
            End Sub))
    End Sub

    ' ---- quick-add: dropdown of account categories ----

    ' lists the saved categories as a menu; picking one fills the account
    ' of the line. Users who may manage categories also get an entry to edit them.
    Private Sub ShowCategoryMenu(row As DataRow, idField As String, nameField As String)
        ' Categories are loaded once and then reused from the cache.
        EnsureCategories()
        Dim menu As New System.Windows.Forms.ContextMenuStrip With {.RightToLeft = System.Windows.Forms.RightToLeft.Yes}
        If _categories Is Nothing OrElse _categories.Rows.Count = 0 Then
            menu.Items.Add(New System.Windows.Forms.ToolStripMenuItem("لا توجد تصنيفات جاهزة بعد") With {.Enabled = False})
        Else
            For Each cat As DataRow In _categories.Rows
                Dim catId As Long = Convert.ToInt64(cat("TreeID"), System.Globalization.CultureInfo.InvariantCulture)
                Dim catName As String = Convert.ToString(cat("TreeName"), System.Globalization.CultureInfo.CurrentCulture).Trim()
                ' Each item shows the category name, with the account name as its tooltip. A click
                ' writes that account into the row that was captured when the menu opened.
                Dim item As New System.Windows.Forms.ToolStripMenuItem(Convert.ToString(cat("CategoryName"), System.Globalization.CultureInfo.CurrentCulture)) With {
                    .ToolTipText = catName}
                AddHandler item.Click, Sub()
                                           row(idField) = catId
                                           row(nameField) = catName
                                           MarkChanged()
                                       End Sub
                menu.Items.Add(item)
            Next
        End If
        Dim manage As Boolean = False
        Try
            ' If the rights lookup fails, the manage entry is not shown.
            manage = SilaAccountTxnRights.FromCurrentSession().CanManageCategories
        Catch
            manage = False
        End Try
        If manage Then
            menu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
            Dim editItem As New System.Windows.Forms.ToolStripMenuItem("تعريف التصنيفات...")
            AddHandler editItem.Click, Sub()
                                           Using dlg As New FrmAccountTxnCategories
                                               dlg.ShowDialog(FindForm())
                                           End Using
                                           ' Clearing the flag forces a reload, so the next menu
                                           ' lists the categories as edited in the dialog.
                                           _categoriesLoaded = False
                                           EnsureCategories()
                                       End Sub
            menu.Items.Add(editItem)
        End If
        ' Disposing through BeginInvoke after Closed lets a pending item click finish before the
        ' menu goes away.
        AddHandler menu.Closed, Sub() menu.BeginInvoke(New Action(Sub() menu.Dispose()))
        menu.Show(System.Windows.Forms.Control.MousePosition)
    End Sub

    Private Sub EnsureCategories()
        If _categoriesLoaded Then Return
        ' The flag is set before loading, so a failed load leaves an empty table that stays until
        ' the manage dialog clears the flag.
        _categoriesLoaded = True
        Try
            _categories = SilaAccountTransactionService.LoadCategories(ConnectionString)
        Catch
            _categories = New DataTable()
        End Try
    End Sub

    ''' <summary>
    ''' Account last used for the same sign of amount on this sheet — pre-fills
    ''' the account of a line that has none (cached per sheet).
    ''' </summary>
    Private Function SuggestFor(negative As Boolean) As KeyValuePair(Of Long, String)
        ' One lookup per sheet id. Example: the first call for sheet 7 queries; later calls for
        ' sheet 7 read the cache; after BindLines with sheet 8, the next call queries again.
        If _suggestCacheSheet <> _sheetID Then
            _suggestCacheSheet = _sheetID
            _suggestNegative = New KeyValuePair(Of Long, String)(0, "")
            _suggestPositive = New KeyValuePair(Of Long, String)(0, "")
            Try
                ' With a sheet id of 0 or less, no connection string, or no charge table, both
                ' pairs stay (0, "") and the sheet is still marked as cached, so it is not
                ' retried.
                If _sheetID > 0 AndAlso Not String.IsNullOrWhiteSpace(ConnectionString) AndAlso
                   SilaCurrencyEsalChargeService.TableExists(ConnectionString) Then
                    Using cn As New System.Data.SqlClient.SqlConnection(ConnectionString)
                        cn.Open()
                        ' Each sign gets the most recent charge (highest ChargeID) with an
                        ' account; the name column joins that account's number and name with " -
                        ' ".
                        Using cmd As New System.Data.SqlClient.SqlCommand(
                            "SELECT (SELECT TOP(1) x.TreeID FROM dbo.TblCurrencyEsalCharge x WHERE x.DocumentType=@sheet AND x.Amount<0 AND x.TreeID>0 ORDER BY x.ChargeID DESC) AS negTree, " &
                            "(SELECT TOP(1) t.TreeNum + N' - ' + t.TreeName FROM dbo.TblTree t WHERE t.TreeID = (SELECT TOP(1) x.TreeID FROM dbo.TblCurrencyEsalCharge x WHERE x.DocumentType=@sheet AND x.Amount<0 AND x.TreeID>0 ORDER BY x.ChargeID DESC)) AS negName, " &
                            "(SELECT TOP(1) x.TreeID FROM dbo.TblCurrencyEsalCharge x WHERE x.DocumentType=@sheet AND x.Amount>0 AND x.TreeID>0 ORDER BY x.ChargeID DESC) AS posTree, " &
                            "(SELECT TOP(1) t.TreeNum + N' - ' + t.TreeName FROM dbo.TblTree t WHERE t.TreeID = (SELECT TOP(1) x.TreeID FROM dbo.TblCurrencyEsalCharge x WHERE x.DocumentType=@sheet AND x.Amount>0 AND x.TreeID>0 ORDER BY x.ChargeID DESC)) AS posName",
                            cn)
                            cmd.Parameters.Add("@sheet", System.Data.SqlDbType.BigInt).Value = _sheetID
                            cmd.CommandTimeout = 30
                            Using reader As System.Data.SqlClient.SqlDataReader = cmd.ExecuteReader()
                                ' A SELECT without FROM returns one row. Null columns become (0,
                                ' "") through PairOf.
                                If reader.Read() Then
                                    _suggestNegative = PairOf(reader, "negTree", "negName")
                                    _suggestPositive = PairOf(reader, "posTree", "posName")
                                End If
                            End Using
                        End Using
                    End Using
                End If
            Catch
            End Try
        End If
        Return If(negative, _suggestNegative, _suggestPositive)
    End Function

    ''' <summary>
    ''' A null id gives (0, ""); a present id with a null name gives an empty name.
    ''' </summary>
    Private Shared Function PairOf(reader As System.Data.IDataReader, idField As String, nameField As String) As KeyValuePair(Of Long, String)
        If reader(idField) Is DBNull.Value Then Return New KeyValuePair(Of Long, String)(0, "")
        Return New KeyValuePair(Of Long, String)(
            Convert.ToInt64(reader(idField), System.Globalization.CultureInfo.InvariantCulture),
            If(reader(nameField) Is DBNull.Value, "", Convert.ToString(reader(nameField), System.Globalization.CultureInfo.CurrentCulture).Trim()))
    End Function

    ' ---- grid navigation: Excel keys + ENTER step-by-step ----

    ' Alt+Up/Alt+Down/Ctrl+Delete/Enter on the charge grid. Returning True
    ' consumes the key — the grid never gets it twice.
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean
        ' Keys are handled only while focus is inside the grid. When a handler declines, for
        ' example Alt+Up on the first line, the key goes on to normal processing.
        If Not Disposing AndAlso Not IsDisposed AndAlso _grid.ContainsFocus Then
            Select Case keyData
                Case System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.Up
                    If MoveFocusedLine(-1) Then Return True
                Case System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.Down
                    If MoveFocusedLine(1) Then Return True
                Case System.Windows.Forms.Keys.Enter
                    If HandleGridEnter() Then Return True
                Case System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Delete
                    If DeleteFocusedLine() Then Return True
            End Select
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ' the fields an Enter stops on, in order
    Private Function EnterColumns() As List(Of DevExpress.XtraGrid.Columns.GridColumn)
        ' Only visible columns are returned, in this order.
        Dim names() As String = {"TreeName", "Amount", "Note"}
        Dim result As New List(Of DevExpress.XtraGrid.Columns.GridColumn)()
        For Each name As String In names
            Dim col As DevExpress.XtraGrid.Columns.GridColumn = _view.Columns.ColumnByFieldName(name)
            If col IsNot Nothing AndAlso col.Visible Then result.Add(col)
        Next
        Return result
    End Function

    Private Function NextEnterColumn(column As DevExpress.XtraGrid.Columns.GridColumn) As DevExpress.XtraGrid.Columns.GridColumn
        Dim list As List(Of DevExpress.XtraGrid.Columns.GridColumn) = EnterColumns()
        If column Is Nothing Then Return list.FirstOrDefault()
        ' Example: from TreeName the next column is Amount, from Amount it is Note, and from Note
        ' it is Nothing. A column outside the list moves to the next listed column to its right,
        ' so the currency column leads to Note.
        Return list.FirstOrDefault(Function(candidate) candidate.VisibleIndex > column.VisibleIndex)
    End Function

    Private Function HandleGridEnter() As Boolean
        ' In editable mode Enter is always consumed, whatever the outcome below.
        If ReadOnlyMode Then Return False
        ' If posting fails, the editor stays open and Enter is swallowed so the user can correct
        ' the value.
        If _view.ActiveEditor IsNot Nothing AndAlso Not _view.PostEditor() Then Return True
        _view.CloseEditor()
        _view.UpdateCurrentRow()
        Dim row As DataRow = FocusedLine()
        Dim column As DevExpress.XtraGrid.Columns.GridColumn = _view.FocusedColumn
        If row Is Nothing OrElse column Is Nothing Then
            ' With no focused cell, Enter jumps to the first field of the first blank line.
            Dim first As DataRow = UserRows().FirstOrDefault(Function(candidate) IsBlankLine(candidate))
            If first IsNot Nothing Then FocusLine(first, EnterColumns().FirstOrDefault())
            Return True
        End If
        ' Enter on an empty account field opens the picker and lands the focus
        ' on the next field
        If column.FieldName = "TreeName" AndAlso LongOf(row, "TreeID") = 0 AndAlso Not IsRowLoadOnCost(row) Then
            If PickAccount(row, "TreeID", "TreeName", Nothing) Then
                FocusLine(row, NextEnterColumn(column))
            End If
            Return True
        End If
        Dim nextColumn As DevExpress.XtraGrid.Columns.GridColumn = NextEnterColumn(column)
        If nextColumn IsNot Nothing Then
            FocusLine(row, nextColumn)
            Return True
        End If
        ' On the last field of a blank line Enter stays put, so pressing Enter repeatedly never
        ' adds rows.
        If IsBlankLine(row) Then Return True
        ' Adds a trailing blank line if needed, then moves to the first field of the next row,
        ' which is often that blank line.
        EnsureTrailingBlankLine()
        Dim rows = UserRows()
        Dim index As Integer = rows.IndexOf(row)
        If index >= 0 AndAlso index + 1 < rows.Count Then
            FocusLine(rows(index + 1), EnterColumns().FirstOrDefault())
        End If
        Return True
    End Function

    Private Sub FocusLine(row As DataRow, column As DevExpress.XtraGrid.Columns.GridColumn)
        If row Is Nothing Then Return
        ' The row is found by its Seq, which is unique, rather than by position, since handles
        ' shift when the view re-sorts.
        Dim handle As Integer = _view.LocateByValue("Seq", row("Seq"))
        If handle < 0 Then Return
        _view.FocusedRowHandle = handle
        _view.MakeRowVisible(handle)
        If column Is Nothing Then Return
        _view.FocusedColumn = column
        ' the account columns open the picker instead of an in-cell editor
        If column.FieldName <> "TreeName" AndAlso column.FieldName <> "PayTreeName" Then _view.ShowEditor()
    End Sub

    Public Function MoveFocusedLine(direction As Integer) As Boolean
        ' The direction must be -1 or 1.
        If ReadOnlyMode OrElse Math.Abs(direction) <> 1 Then Return False
        ' A value that fails to post cancels the move and returns False, so the key goes on to
        ' normal processing.
        If _view.ActiveEditor IsNot Nothing AndAlso Not _view.PostEditor() Then Return False
        _view.UpdateCurrentRow()
        Dim row As DataRow = FocusedLine()
        If row Is Nothing OrElse IsBlankLine(row) Then Return False
        ' Blank lines are left out of the candidates, so the trailing blank line stays last and a
        ' real line never moves past it. Example: A(Seq 2), B(5), C(9); moving B up gives B Seq 2
        ' and A Seq 5, so the order becomes B, A, C.
        Dim rows As List(Of DataRow) = (From candidate In UserRows() Where Not IsBlankLine(candidate)).ToList()
        Dim index As Integer = rows.IndexOf(row)
        Dim targetIndex As Integer = index + direction
        If index < 0 OrElse targetIndex < 0 OrElse targetIndex >= rows.Count Then Return False

        ' The earlier _binding value is restored afterwards, rather than set to False.
        Dim restoreBinding As Boolean = _binding
        ' Inside BeginDataUpdate/EndDataUpdate the view re-sorts once, after both Seq values have
        ' changed.
        _view.BeginDataUpdate()
        Try
            _binding = True
            ' swap 'Seq' only: the sequence defines the visual order
            Dim sequence As Object = row("Seq")
            row("Seq") = rows(targetIndex)("Seq")
            rows(targetIndex)("Seq") = sequence
        Finally
            _binding = restoreBinding
            _view.EndDataUpdate()
        End Try
        MarkChanged()
        ' The moved row is focused again by its Seq, on the same column.
        FocusLine(row, _view.FocusedColumn)
        Return True
    End Function

    ''' <summary>
    ''' Removes the focused charge line; the blank trailing line is never removed.
    ''' </summary>
    Public Function DeleteFocusedLine() As Boolean
        Dim row As DataRow = FocusedLine()
        ' Blank lines cannot be deleted, so the trailing blank line stays. Deleting the last real
        ' line leaves only that blank line.
        If row Is Nothing OrElse ReadOnlyMode OrElse IsBlankLine(row) Then Return False
        _view.CloseEditor()
        _table.Rows.Remove(row)
        MarkChanged()
        Return True
    End Function

    Private Sub ViewFocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs)
        ' Keeps the journal sentence in step with the focused line.
        RefreshSummary()
    End Sub

    Private Sub RefreshSummary()
        ' never call into a disposing grid
        If IsDisposed OrElse Disposing OrElse _grid.IsDisposed Then Return
        Dim row As DataRow = _view.GetFocusedDataRow()
        Dim sentence As String = "القيد:"
        If row IsNot Nothing AndAlso Not IsBlankLine(row) Then
            Dim amount As Decimal = AmountOf(row)
            ' The absolute amount is shown; the direction appears as the debit or credit side.
            Dim text As String = Math.Abs(amount).ToString("n3", System.Globalization.CultureInfo.CurrentCulture)
            If IsRowForeign(row) Then
                ' a foreign line also shows its value in the firm's base currency
                text &= " " & CurrencyNameOf(LongOf(row, "CurrID")) & " (" & BaseAmountOfRow(row).ToString("n3", System.Globalization.CultureInfo.CurrentCulture) & ")"
            End If
            Dim counter As String = Convert.ToString(row("TreeName"), System.Globalization.CultureInfo.CurrentCulture).Trim()
            Dim sold As String = Convert.ToString(row("PayTreeName"), System.Globalization.CultureInfo.CurrentCulture).Trim()
            If counter = "" AndAlso IsRowLoadOnCost(row) Then counter = "تكلفة العملة المشتراة"
            ' Negative unloaded: debit the account, credit the counter account. Positive unloaded:
            ' debit the counter account, credit the account. Loaded lines name only the counter
            ' account plus the cost phrase. A zero amount leaves just the bare prefix.
            If amount < 0D Then
                If IsRowLoadOnCost(row) Then
                    sentence = "القيد: دائن: " & sold & " " & text & " — " & LoadedPhrase(True)
                Else
                    ' a negative line debits the account and credits the
                    ' counter account
                    sentence = "القيد: مدين: " & counter & " " & text & " — دائن: " & sold & " " & text
                End If
            ElseIf amount > 0D Then
                If IsRowLoadOnCost(row) Then
                    sentence = "القيد: مدين: " & sold & " " & text & " — " & LoadedPhrase(False)
                Else
                    sentence = "القيد: مدين: " & sold & " " & text & " — دائن: " & counter & " " & text
                End If
            End If
        End If
        _journalLabel.Text = sentence
        ' The totals always use base-currency values.
        _totalsLabel.Text = "الإجمالي بعملة الشركة: " & TotalsText()
    End Sub

    ''' <summary>
    ''' moneyOut is True for a negative loaded line, which adds to the cost, and False for a
    ''' positive one, which subtracts.
    ''' </summary>
    Private Function LoadedPhrase(moneyOut As Boolean) As String
        ' names the loaded currency, not the firm's base
        Dim currency As String = If(String.IsNullOrWhiteSpace(LoadedCurrencyName), "العملة", LoadedCurrencyName.Trim())
        If moneyOut Then Return "يُضاف إلى تكلفة " & currency & " المشتراة"
        Return "يُخصم من تكلفة " & currency & " المشتراة"
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            ' Unhooks any amount editor still tracked. The picker is disposed here because it was
            ' created by this panel.
            StopAmountInk()
            If _picker IsNot Nothing Then _picker.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
