''' <summary>
''' Lets the user manage pages of item shortcut buttons, either for the company-wide set or for one
''' sales sheet. On Shown, the form builds two in-memory DataTables bound to the pages and buttons
''' grids. It then fills the sheet selector and loads the set for the chosen sheet through
''' SilaItemShortcutService.LoadSetAsync. Each command collects IDs from the focused rows and passes
''' its service call to RunWriteAsync, which runs the call on a worker thread, reloads the set and
''' shows a status message. The flags _busy and _selectionChanging keep writes and reloads from
''' overlapping, and UpdateCommandsState enables commands from the current selection.
''' </summary>
Public Class FrmItemShortcutManager
    ''' <summary>
    ''' Item count above which adding a category or creating category pages asks for confirmation:
    ''' 60 items pass silently, 61 prompt.
    ''' </summary>
    Private Const CategoryConfirmLimit As Integer = 60

    ''' <summary>
    ''' Sheet to preselect when the form opens; if it is not among the loaded sheet IDs, the first
    ''' entry (ID 0) is selected instead.
    ''' </summary>
    Property InitialSheetID As Long
    ''' <summary>
    ''' Item to locate after the first load. ApplyFocusItem focuses its button, or starts the
    ''' add-items flow with it preset when no page holds it; the value is reset to 0 once handled.
    ''' </summary>
    Property FocusItemID As Long

    ''' <summary>
    ''' Creates the form with the given sheet preselected, centers it on the owner and shows it
    ''' modally; the Using block disposes it after it closes.
    ''' </summary>
    Public Shared Sub OpenManager(ByVal owner As Form, ByVal sheetId As Long)
        Using manager = New FrmItemShortcutManager With {.InitialSheetID = sheetId}
            VelratoFormPlacement.CenterOnOwner(manager, owner, False)
            manager.ShowDialog(owner)
        End Using
    End Sub

    ''' <summary>
    ''' Runs parallel to SheetSelector's items: combo index i maps to _sheetIds(i), and index 0
    ''' holds 0 for the company set.
    ''' </summary>
    Private ReadOnly _sheetIds As New List(Of Long)
    ''' <summary>
    ''' The set last returned by LoadSetAsync; both tables are rebuilt from it, and it is Nothing
    ''' before the first load.
    ''' </summary>
    Private _loadedSet As VelratoItemShortcutSet
    ''' <summary>
    ''' Bound once as the grid data sources, so only their rows are ever cleared and refilled, never
    ''' the tables themselves.
    ''' </summary>
    Private ReadOnly _pagesTable As New DataTable
    Private ReadOnly _buttonsTable As New DataTable
    ''' <summary>
    ''' True while RunWriteAsync runs; blocks a second write, reloads triggered by sheet changes,
    ''' and UpdateCommandsState.
    ''' </summary>
    Private _busy As Boolean
    ''' <summary>
    ''' Set once BuildTables has added the columns; event handlers ignore changes before that.
    ''' </summary>
    Private _tablesReady As Boolean
    ''' <summary>
    ''' True while ReloadSetAsync runs, so FocusedRowChanged raised by refilling the tables does not
    ''' refill buttons mid-reload, and a nested reload is skipped.
    ''' </summary>
    Private _selectionChanging As Boolean
    ''' <summary>
    ''' Makes ApplyFocusItem act only once per form instance.
    ''' </summary>
    Private _focusHandled As Boolean

    ''' <summary>
    ''' Gives a group control the shared look: name, caption text, 2-pixel padding and a bold 9.5 pt
    ''' caption font.
    ''' </summary>
    Private Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl, ByVal controlName As String, ByVal caption As String)
        group.Name = controlName
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' Makes a grid view display-only, with no editing, group panel, row indicator or grouping, and
    ''' columns sized to fill the width.
    ''' </summary>
    Private Shared Sub ConfigureReadOnlyView(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
        view.OptionsBehavior.Editable = False
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.ColumnAutoWidth = True
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.OptionsCustomization.AllowGroup = False
        view.RowHeight = 26
    End Sub

    ''' <summary>
    ''' Adds a column bound to the field name. Visible columns get the next VisibleIndex and their
    ''' width limits; hidden ones keep the defaults and are also left out of the customization form.
    ''' </summary>
    Private Shared Sub AddColumn(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal columnName As String, ByVal field As String, ByVal caption As String, ByVal columnWidth As Integer, ByVal minWidth As Integer, ByVal isVisible As Boolean)
        Dim column As New DevExpress.XtraGrid.Columns.GridColumn With {
            .Name = columnName,
            .FieldName = field,
            .Caption = caption,
            .Visible = isVisible
        }
        If isVisible Then
            ' The count is read before the column is added, so columns appear in the order they
            ' are added: the third visible column added gets index 2.
            column.VisibleIndex = view.Columns.Count
            column.Width = columnWidth
            column.MinWidth = minWidth
        End If
        column.OptionsColumn.ShowInCustomizationForm = isVisible
        view.Columns.Add(column)
    End Sub

    ''' <summary>
    ''' Centers text horizontally and vertically, first in the view-level appearances and then in
    ''' each existing column's header and cells; columns added after this call are not covered.
    ''' </summary>
    Private Shared Sub CenterGrid(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
        Dim headerAppearance = New DevExpress.Utils.AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row, view.Appearance.FooterPanel, view.Appearance.GroupRow, view.Appearance.GroupFooter}
        For Each viewAppearance As DevExpress.Utils.AppearanceObject In headerAppearance
            viewAppearance.Options.UseTextOptions = True
            viewAppearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            viewAppearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next

        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            Dim columnAppearance = New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
            For Each cellAppearance As DevExpress.Utils.AppearanceObject In columnAppearance
                cellAppearance.Options.UseTextOptions = True
                cellAppearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                cellAppearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets up a command button: the caption doubles as accessible name, a tooltip, a fixed height
    ''' of 41 pixels, the light paint style, and a 20x20 SVG icon drawn to the right of the text.
    ''' </summary>
    Private Shared Sub ConfigureCommand(
        ByVal button As DevExpress.XtraEditors.SimpleButton,
        ByVal buttonName As String,
        ByVal caption As String,
        ByVal hint As String,
        ByVal iconKey As String,
        ByVal resources As System.ComponentModel.ComponentResourceManager,
        ByVal buttonWidth As Integer)
        button.Name = buttonName
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(buttonWidth, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        ' The icon is read from the resource manager by key and cast to SvgImage; a resource of
        ' another type under that key throws InvalidCastException.
        button.ImageOptions.SvgImage = CType(resources.GetObject(iconKey), DevExpress.Utils.Svg.SvgImage)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
    End Sub

#Region "التحميل"

    ''' <summary>
    ''' Defines the columns of both tables; the flag turns later calls into no-ops so columns are
    ''' never added twice. Column names must match those read by SelectedPageID, SelectedButtonID,
    ''' the move methods and ApplyFocusItem.
    ''' </summary>
    Private Sub BuildTables()
        If _tablesReady Then Exit Sub
        _tablesReady = True

        ' Column order must match the positional Rows.Add call in FillPages; a mismatch puts
        ' values in the wrong columns or fails the type conversion.
        _pagesTable.Columns.Add("PageID", GetType(Long))
        _pagesTable.Columns.Add("PageName", GetType(String))
        _pagesTable.Columns.Add("ColorText", GetType(String))
        _pagesTable.Columns.Add("DisplayOrder", GetType(Integer))

        ' Column order must match the positional Rows.Add call in FillButtons.
        _buttonsTable.Columns.Add("ButtonID", GetType(Long))
        _buttonsTable.Columns.Add("PageID", GetType(Long))
        _buttonsTable.Columns.Add("DisplayOrder", GetType(Integer))
        _buttonsTable.Columns.Add("ItemID", GetType(Long))
        _buttonsTable.Columns.Add("ItemName", GetType(String))
        _buttonsTable.Columns.Add("CaptionText", GetType(String))
        _buttonsTable.Columns.Add("ColorText", GetType(String))
    End Sub

    ''' <summary>
    ''' Selects the sheet by ID rather than by index. Example: with _sheetIds {0, 12, 17} and
    ''' InitialSheetID 17, index 2 is selected; ID 99 falls back to index 0. Setting SelectedIndex
    ''' raises SelectedIndexChanged, which performs the load.
    ''' </summary>
    Private Sub SelectInitialSheet()
        Dim index = _sheetIds.IndexOf(InitialSheetID)
        SheetSelector.SelectedIndex = If(index >= 0, index, 0)
    End Sub

    ''' <summary>
    ''' Maps the combo index back to a sheet ID and returns 0, the company set, when the index is
    ''' out of range.
    ''' </summary>
    Private Function CurrentSheetID() As Long
        If SheetSelector.SelectedIndex < 0 OrElse SheetSelector.SelectedIndex >= _sheetIds.Count Then Return 0
        Return _sheetIds(SheetSelector.SelectedIndex)
    End Function

    ''' <summary>
    ''' Turns the company case (ID 0 or less) into Nothing for service calls that take a nullable
    ''' sheet, and keeps positive IDs.
    ''' </summary>
    Private Function SheetOrNull() As Long?
        Dim sheetId = CurrentSheetID()
        Return If(sheetId > 0, sheetId, New Long?)
    End Function

    ''' <summary>
    ''' Rebuilds the pages table in the loaded set's order and refocuses the page with
    ''' preferredPageID, so a reload after a write keeps the user on the same page. When that ID is
    ''' 0 or no longer exists, the first row is focused.
    ''' </summary>
    Private Sub FillPages(ByVal preferredPageID As Long)
        _pagesTable.Rows.Clear()
        If _loadedSet Is Nothing Then Exit Sub

        For Each page In _loadedSet.Pages
            _pagesTable.Rows.Add(page.IDNumber, page.PageName, HexColor(page.PageColor), page.DisplayOrder)
        Next

        If _pagesTable.Rows.Count = 0 Then Exit Sub

        Dim preferredRow = 0
        If preferredPageID > 0 Then
            For rowIndex = 0 To _pagesTable.Rows.Count - 1
                If CLng(_pagesTable.Rows(rowIndex)("PageID")) = preferredPageID Then
                    preferredRow = rowIndex
                    Exit For
                End If
            Next
        End If

        ' FocusedRowHandle expects a view handle, not a table index, so the index is converted
        ' through GetRowHandle.
        PagesView.FocusedRowHandle = PagesView.GetRowHandle(preferredRow)
    End Sub

    ''' <summary>
    ''' Reads the page ID from the focused grid row; 0 means no page is focused, and callers treat
    ''' it that way.
    ''' </summary>
    Private Function SelectedPageID() As Long
        Dim row = PagesView.GetFocusedDataRow()
        If row Is Nothing Then Return 0
        Return CLng(row("PageID"))
    End Function

    ''' <summary>
    ''' Refills the buttons for the newly focused page. The call is skipped during ReloadSetAsync,
    ''' which fills the buttons itself after setting focus.
    ''' </summary>
    Private Sub PagesView_FocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles PagesView.FocusedRowChanged
        If _selectionChanging OrElse Not _tablesReady Then Exit Sub
        FillButtons()
        UpdateCommandsState()
    End Sub

    ''' <summary>
    ''' Lists the buttons of the focused page from the cached _loadedSet, so no database call
    ''' happens here; the table stays empty when nothing is loaded or no page matches.
    ''' </summary>
    Private Sub FillButtons()
        _buttonsTable.Rows.Clear()
        If _loadedSet Is Nothing Then Exit Sub

        Dim pageID = SelectedPageID()
        Dim page = _loadedSet.Pages.FirstOrDefault(Function(candidate) candidate.IDNumber = pageID)
        If page Is Nothing Then Exit Sub

        For Each button In page.Buttons
            ' A Nothing caption becomes an empty string with surrounding spaces dropped, and a
            ' button with no color shows empty text.
            _buttonsTable.Rows.Add(button.IDNumber, button.PageID, button.DisplayOrder, button.ItemID, button.ItemName, If(button.Caption, "").Trim(), HexColor(button.ButtonColor))
        Next
    End Sub

    Private Function SelectedButtonID() As Long
        Dim row = ButtonsView.GetFocusedDataRow()
        If row Is Nothing Then Return 0
        Return CLng(row("ButtonID"))
    End Function

    ''' <summary>
    ''' Builds the status line. It says whether the company set or the sheet set is shown, adds a
    ''' note when a sheet has no pages of its own and falls back to the company set, then gives the
    ''' page count and the button total.
    ''' </summary>
    Private Function StatusSummary() As String
        If _loadedSet Is Nothing Then Return ""

        ' Sums across all pages: 3 pages holding 4, 0 and 5 buttons give 9.
        Dim buttonsCount = _loadedSet.Pages.Sum(Function(page) page.Buttons.Count)
        ' Index 0, or no selection, is the company entry that LoadSheetsAsync adds first.
        Dim scope = If(SheetSelector.SelectedIndex <= 0, "مجموعة الشركة", "مجموعة الدفتر")
        If Not _loadedSet.UsesOwnPages AndAlso SheetSelector.SelectedIndex > 0 Then
            scope &= " (لا صفحات خاصة بالدفتر؛ يعرض مجموعة الشركة)"
        End If
        Return scope & " — الصفحات: " & _loadedSet.Pages.Count.ToString(Globalization.CultureInfo.CurrentCulture) &
               "، الاختصارات: " & buttonsCount.ToString(Globalization.CultureInfo.CurrentCulture) & "."
    End Function

    ''' <summary>
    ''' Turns a stored ARGB integer into "#RRGGBB" text without the alpha byte, for example
    ''' &amp;HFF336699 gives "#336699"; a missing value gives an empty string.
    ''' </summary>
    Private Shared Function HexColor(ByVal argb As Integer?) As String
        If Not argb.HasValue Then Return ""
        Return Drawing.ColorTranslator.ToHtml(Drawing.Color.FromArgb(argb.Value))
    End Function

    ''' <summary>
    ''' Overload for writes with a fixed success message: it wraps the action in a function
    ''' returning that message and calls the main RunWriteAsync with no confirmation step.
    ''' </summary>
    Private Function RunWriteAsync(ByVal work As Action, ByVal successMessage As String) As Task
        Return RunWriteAsync(
            Function()
                work()
                Return successMessage
            End Function)
    End Function

    ''' <summary>
    ''' Enables or disables the sheet selector and every control in the Commands and ItemCommands
    ''' containers together while a write runs.
    ''' </summary>
    Private Sub SetBusy(ByVal busy As Boolean)
        SheetSelector.Enabled = Not busy
        For Each button As Control In Commands.Controls.Cast(Of Control)().Concat(ItemCommands.Controls.Cast(Of Control)())
            button.Enabled = Not busy
        Next
    End Sub

    ''' <summary>
    ''' Recomputes which commands are usable from the focused page and button, whether a specific
    ''' sheet is selected, and whether the loaded set is that sheet's own. It is skipped while busy
    ''' so SetBusy's disabled state holds; RunWriteAsync calls it again after clearing _busy.
    ''' </summary>
    Private Sub UpdateCommandsState()
        If _busy Then Exit Sub
        Dim hasPage = SelectedPageID() > 0
        Dim hasButton = SelectedButtonID() > 0
        Dim hasOwnSheet = SheetSelector.SelectedIndex > 0
        Dim hasOwnSet = _loadedSet IsNot Nothing AndAlso _loadedSet.UsesOwnPages
        BtnRename.Enabled = hasPage
        ' Color and move act on either a button or a page, so either selection enables them.
        BtnColor.Enabled = hasPage OrElse hasButton
        BtnDeletePage.Enabled = hasPage
        BtnUp.Enabled = hasPage OrElse hasButton
        BtnDown.Enabled = hasPage OrElse hasButton
        BtnAddItems.Enabled = hasPage
        BtnAddCategory.Enabled = hasPage
        ' Needs only a ready schema, not a focused page, because this command creates pages.
        BtnCreateCategoryPages.Enabled = _loadedSet IsNot Nothing AndAlso _loadedSet.SchemaReady
        BtnDeleteButton.Enabled = hasButton
        ' Copy is offered only for a sheet that still shows the company set, and delete only once
        ' the sheet has its own set, so the two are never enabled together.
        BtnCopySet.Enabled = hasOwnSheet AndAlso Not hasOwnSet
        BtnDeleteSet.Enabled = hasOwnSheet AndAlso hasOwnSet
    End Sub

#End Region

#Region "التنقل"

    Private Sub BtnUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnUp.Click
        MoveSelected(-1)
    End Sub

    Private Sub BtnDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnDown.Click
        MoveSelected(1)
    End Sub

    ''' <summary>
    ''' Moves the focused button when the buttons grid has keyboard focus and a button is focused;
    ''' otherwise moves the focused page. With neither selected nothing happens.
    ''' </summary>
    Private Sub MoveSelected(ByVal delta As Integer)
        If ButtonsGrid.ContainsFocus AndAlso SelectedButtonID() > 0 Then
            MoveButtonRow(delta)
        ElseIf SelectedPageID() > 0 Then
            MovePageRow(delta)
        End If
    End Sub

#End Region

#Region "أدوات إضافية"

    ''' <summary>
    ''' Builds the confirmation text for creating pages from categories. A line is added when the
    ''' item count exceeds CategoryConfirmLimit, and another when there are items and the sheet
    ''' would lose its company pages. Example: 40 items with no replacement gives an empty string;
    ''' 75 items give the count line plus the closing question.
    ''' </summary>
    Private Shared Function CategoryPageConfirmationText(ByVal itemCount As Long, ByVal replacesCompanyPages As Boolean) As String
        Dim messages As New List(Of String)
        If itemCount > CategoryConfirmLimit Then
            messages.Add("تضم الفئات المحددة " & itemCount.ToString(Globalization.CultureInfo.CurrentCulture) & " صنفًا.")
        End If
        If itemCount > 0 Then
            If replacesCompanyPages Then
                messages.Add("سيعرض هذا الدفتر صفحاته الخاصة، وستختفي منه صفحات الشركة.")
            End If
        End If
        ' An empty result tells the caller to skip the dialog; the question is appended only when
        ' there is something to confirm.
        If messages.Count = 0 Then Return String.Empty
        messages.Add("هل تريد المتابعة؟")
        Return String.Join(Environment.NewLine, messages)
    End Function

    ''' <summary>
    ''' Yes/No warning box whose default button is No, so pressing Enter declines; only an explicit
    ''' Yes returns True.
    ''' </summary>
    Private Shared Function Confirm(ByVal message As String, Optional ByVal title As String = "تأكيد الحذف") As Boolean
        Return DevExpress.XtraEditors.XtraMessageBox.Show(
            message, title, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes
    End Function

    ''' <summary>
    ''' Command states are refreshed whenever either grid receives focus.
    ''' </summary>
    Private Sub ButtonsGrid_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonsGrid.Enter
        UpdateCommandsState()
    End Sub

    Private Sub PagesGrid_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles PagesGrid.Enter
        UpdateCommandsState()
    End Sub

    ''' <summary>
    ''' Escape closes the form, and Handled stops further processing of the key.
    ''' </summary>
    Private Sub FrmItemShortcutManager_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
            e.Handled = True
        End If
    End Sub

#End Region

#Region "أوامر الإغلاق والتحميل"

    Private Sub BtnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' First-load sequence: build and bind the tables, fill the sheet selector, then pick the
    ''' initial sheet so that SelectedIndexChanged loads its set. The explicit reload covers the
    ''' case where no index is selected. Failures in any step go to an error-details dialog instead
    ''' of escaping the Async Sub.
    ''' </summary>
    Private Async Sub FrmItemShortcutManager_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        Try
            ' The tables must exist and be bound before SelectInitialSheet, because the selection
            ' handler returns early until _tablesReady is set.
            BuildTables()
            PagesGrid.DataSource = _pagesTable
            ButtonsGrid.DataSource = _buttonsTable

            Await LoadSheetsAsync()
            SelectInitialSheet()
            UpdateCommandsState()
            If SheetSelector.SelectedIndex < 0 Then
                Await ReloadSetAsync()
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmItemShortcutManager.FrmItemShortcutManager_Shown",
                Me,
                ex.Message,
                MessageBoxIcon.Exclamation,
                "")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the sheets the user may use and rebuilds the selector items and _sheetIds together,
    ''' with the company entry (ID 0) first so their indexes stay aligned.
    ''' </summary>
    Private Async Function LoadSheetsAsync() As Task
        Dim sheets = Await VelratoSalesWorkspaceDataService.LoadAllowedSalesSheetsAsync(Nothing)
        ' The form can close while the query is running; controls are then left untouched.
        If IsDisposed OrElse Disposing Then Exit Function
        SheetSelector.Properties.Items.Clear()
        _sheetIds.Clear()

        SheetSelector.Properties.Items.Add("كل الدفاتر (الشركة)")
        _sheetIds.Add(0)
        For Each row As DataRow In sheets.Rows
            SheetSelector.Properties.Items.Add(Convert.ToString(row("SheetName"),
                                                                Globalization.CultureInfo.CurrentCulture))
            _sheetIds.Add(Convert.ToInt64(row("SheetID"), Globalization.CultureInfo.InvariantCulture))
        Next
    End Function

    ''' <summary>
    ''' A sheet change reloads the set, except before the tables exist or while a write runs, since
    ''' the write reloads by itself when it finishes.
    ''' </summary>
    Private Async Sub SheetSelector_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SheetSelector.SelectedIndexChanged
        If _busy OrElse Not _tablesReady Then Exit Sub
        Await ReloadSetAsync()
    End Sub

    ''' <summary>
    ''' Loads the set for the current sheet and refreshes both grids, the status text and the
    ''' command states, keeping the previously focused page when it still exists. A reentrant call
    ''' is ignored, and the flag is cleared in Finally even on failure or early exit. Load failures
    ''' are shown in the status label instead of being thrown.
    ''' </summary>
    Private Async Function ReloadSetAsync() As Task
        If _selectionChanging Then Exit Function
        _selectionChanging = True
        Try
            ' Captured before anything else, because refilling the pages table loses the focused
            ' row.
            Dim previousPageID = SelectedPageID()
            Dim loadedSet = Await SilaItemShortcutService.LoadSetAsync(CurrentSheetID())
            If IsDisposed OrElse Disposing Then Exit Function
            _loadedSet = loadedSet
            ' A missing set, or one whose schema is not ready, clears both grids and shows the
            ' schema message. _loadedSet is still replaced, so commands that depend on it become
            ' disabled.
            If loadedSet Is Nothing OrElse Not loadedSet.SchemaReady Then
                _pagesTable.Rows.Clear()
                _buttonsTable.Rows.Clear()
                StatusLabel.Text = "تحتاج قاعدة البيانات إلى تحديث. أعد تسجيل الدخول."
                UpdateCommandsState()
                Exit Function
            End If

            FillPages(previousPageID)
            FillButtons()
            UpdateCommandsState()
            StatusLabel.Text = StatusSummary()
            ' Runs after both grids are filled so the focus item can be found in them; it starts
            ' without being awaited.
            ApplyFocusItem()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex,
                                                            "FrmItemShortcutManager.ReloadSetAsync",
                                                            "تعذر تحميل الاختصارات: " & ex.Message)
        Finally
            _selectionChanging = False
        End Try
    End Function

    ''' <summary>
    ''' Central write pipeline. It refuses to start while another write runs, disables the commands,
    ''' asks the optional confirmation, then runs the work on the thread pool, reloads the set and
    ''' shows the returned message. A declined confirmation leaves through Finally, which restores
    ''' the flag and the commands. Errors from the confirmation, the work or the reload go to the
    ''' status label.
    ''' </summary>
    Private Async Function RunWriteAsync(ByVal work As Func(Of String),
                                         Optional ByVal confirmBeforeWrite As Func(Of Task(Of Boolean)) = Nothing) As Task
        If _busy Then Exit Function
        _busy = True
        SetBusy(True)
        Try
            ' Clears an older tooltip, such as the empty-categories list left by an earlier run.
            StatusLabel.ToolTip = ""
            If confirmBeforeWrite IsNot Nothing AndAlso Not Await confirmBeforeWrite() Then Exit Function
            ' The work runs off the UI thread, so callers capture the connection string, user
            ' number and IDs beforehand instead of reading controls inside it.
            Dim successMessage = Await Task.Run(work)
            ' The reload runs while _busy is still True, so sheet-change events and
            ' UpdateCommandsState inside it stay held back until Finally.
            Await ReloadSetAsync()
            ' An empty message keeps the summary that ReloadSetAsync has just written.
            If Not IsDisposed AndAlso Not String.IsNullOrEmpty(successMessage) Then StatusLabel.Text = successMessage
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex,
                                                             "FrmItemShortcutManager.RunWriteAsync",
                                                             "تعذر إكمال العملية: " & ex.Message)
        Finally
            _busy = False
            If Not IsDisposed Then
                SetBusy(False)
                UpdateCommandsState()
            End If
        End Try
    End Function

#End Region

#Region "أوامر الصفحات"

    ''' <summary>
    ''' Asks for a page name, and cancelled or blank input does nothing. The page goes to the
    ''' current sheet's set, or to the company set when SheetOrNull returns Nothing.
    ''' </summary>
    Private Async Sub BtnNewPage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnNewPage.Click
        Dim newName = DevExpress.XtraEditors.XtraInputBox.Show("اسم الصفحة الجديدة:", "صفحة جديدة", "")
        If newName Is Nothing OrElse newName.Trim().Length = 0 Then Exit Sub

        ' These values are read on the UI thread before the lambda runs on a worker thread.
        Dim connectionString = MedicalClinicalSql.ConnectionString
        Dim sheetId = SheetOrNull()
        Dim userNo = MedicalClinicalSql.UserNo()
        Dim trimmedName = newName.Trim()
        Await RunWriteAsync(Sub() SilaItemShortcutService.AddPage(connectionString, sheetId, trimmedName, userNo),
                            "أُضيفت صفحة جديدة.")
    End Sub

    ''' <summary>
    ''' Renames the focused page, prefilling the input with its current name; cancelled or blank
    ''' input keeps the old name.
    ''' </summary>
    Private Async Sub BtnRename_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnRename.Click
        Dim pageID = SelectedPageID()
        If pageID <= 0 Then Exit Sub
        Dim current = Convert.ToString(PagesView.GetFocusedDataRow()("PageName"), Globalization.CultureInfo.CurrentCulture)
        Dim newName = DevExpress.XtraEditors.XtraInputBox.Show("الاسم الجديد للصفحة [" & current & "]…", "تعديل اسم الصفحة", current)
        If newName Is Nothing OrElse newName.Trim().Length = 0 Then Exit Sub

        Dim connectionString = MedicalClinicalSql.ConnectionString
        Dim userNo = MedicalClinicalSql.UserNo()
        Dim trimmedName = newName.Trim()
        Await RunWriteAsync(Sub() SilaItemShortcutService.RenamePage(connectionString, pageID, trimmedName, userNo),
                            "عُدل اسم الصفحة.")
    End Sub

    ''' <summary>
    ''' Colors the focused button when the buttons grid has focus, otherwise the focused page. The
    ''' choice is made before the color dialog opens, because the dialog takes focus away from the
    ''' grid.
    ''' </summary>
    Private Async Sub BtnColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnColor.Click
        Dim pageID = SelectedPageID()
        Dim buttonID = SelectedButtonID()
        Dim wantButton = buttonID > 0 AndAlso ButtonsGrid.ContainsFocus
        If Not wantButton AndAlso pageID <= 0 Then Exit Sub

        Using dialog As New ColorDialog With {.FullOpen = True}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            ' Stored as an ARGB integer, the form that HexColor reads back.
            Dim argb = dialog.Color.ToArgb()
            Dim connectionString = MedicalClinicalSql.ConnectionString
            Dim userNo = MedicalClinicalSql.UserNo()
            If wantButton Then
                Await RunWriteAsync(Sub() SilaItemShortcutService.SetButtonColor(connectionString, buttonID,
                                                                                 argb, userNo), "غيّر لون الاختصار.")
            Else
                Await RunWriteAsync(Sub() SilaItemShortcutService.SetPageColor(connectionString, pageID,
                                                                               argb, userNo), "غيّر لون الصفحة.")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Deletes the focused page after confirmation; the prompt warns that its shortcuts go with it.
    ''' </summary>
    Private Async Sub BtnDeletePage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnDeletePage.Click
        Dim pageID = SelectedPageID()
        If pageID <= 0 OrElse Not Confirm("هل تريد حذف الصفحة المحددة وكل اختصاراتها؟") Then Exit Sub
        Dim connectionString = MedicalClinicalSql.ConnectionString
        Dim userNo = MedicalClinicalSql.UserNo()
        Await RunWriteAsync(Sub() SilaItemShortcutService.DeletePage(connectionString, pageID, userNo),
                            "حُذفت الصفحة.")
    End Sub

    ''' <summary>
    ''' Removes the focused button after confirmation.
    ''' </summary>
    Private Async Sub BtnDeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnDeleteButton.Click
        Dim buttonID = SelectedButtonID()
        If buttonID <= 0 OrElse Not Confirm("هل تريد حذف الاختصار المحدد؟") Then Exit Sub
        Dim connectionString = MedicalClinicalSql.ConnectionString
        Dim userNo = MedicalClinicalSql.UserNo()
        Await RunWriteAsync(Sub() SilaItemShortcutService.RemoveButton(connectionString, buttonID, userNo),
                            "حُذف الاختصار.")
    End Sub

    ''' <summary>
    ''' Sends the whole new page order instead of a single swap. Example: pages {5, 8, 9} with 9
    ''' focused and delta -1 give index 2, target 1, and order {5, 9, 8}. Moving the first page up
    ''' or the last page down gives an out-of-range target, and nothing is written.
    ''' </summary>
    Private Async Sub MovePageRow(ByVal delta As Integer)
        Dim currentRow = PagesView.GetFocusedDataRow()
        If currentRow Is Nothing Then Exit Sub
        Dim pageID = CLng(currentRow("PageID"))
        Dim order As New List(Of Long)
        For Each row As DataRow In _pagesTable.Rows
            order.Add(CLng(row("PageID")))
        Next
        Dim index = order.IndexOf(pageID)
        Dim target = index + delta
        If index < 0 OrElse target < 0 OrElse target >= order.Count Then Exit Sub
        order.RemoveAt(index)
        order.Insert(target, pageID)
        Dim connectionString = MedicalClinicalSql.ConnectionString
        Dim userNo = MedicalClinicalSql.UserNo()
        Await RunWriteAsync(Sub() SilaItemShortcutService.ReorderPages(connectionString, order, userNo),
                            "غيّر ترتيب الصفحات.")
    End Sub

    ''' <summary>
    ''' Same scheme for the buttons of the focused page, whose ID is passed with the order. Example:
    ''' buttons {11, 12, 13} with 11 focused and delta 1 give {12, 11, 13}.
    ''' </summary>
    Private Async Sub MoveButtonRow(ByVal delta As Integer)
        Dim currentRow = ButtonsView.GetFocusedDataRow()
        If currentRow Is Nothing Then Exit Sub
        Dim buttonID = CLng(currentRow("ButtonID"))
        Dim pageID = SelectedPageID()
        Dim order As New List(Of Long)
        For Each row As DataRow In _buttonsTable.Rows
            order.Add(CLng(row("ButtonID")))
        Next
        Dim index = order.IndexOf(buttonID)
        Dim target = index + delta
        If index < 0 OrElse target < 0 OrElse target >= order.Count Then Exit Sub
        order.RemoveAt(index)
        order.Insert(target, buttonID)
        Dim connectionString = MedicalClinicalSql.ConnectionString
        Dim userNo = MedicalClinicalSql.UserNo()
        Await RunWriteAsync(Sub() SilaItemShortcutService.ReorderButtons(connectionString, pageID, order, userNo),
                            "غيّر ترتيب الاختصارات.")
    End Sub

#End Region

#Region "أوامر الأصناف"

    Private Async Sub BtnAddItems_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddItems.Click
        Await StartAddItemsAsync(0)
    End Sub

    ''' <summary>
    ''' Collects item IDs by reopening the item search until it returns no item, then adds them all
    ''' to the focused page in one write. A preset ID from ApplyFocusItem starts the list, and each
    ''' repeated pick is kept once. Nothing is written when the list stays empty.
    ''' </summary>
    Private Async Function StartAddItemsAsync(ByVal presetItemId As Long) As Task
        Dim pageID = SelectedPageID()
        If pageID <= 0 Then
            StatusLabel.Text = "أنشئ صفحة أولًا ثم أضف الأصناف إليها."
            Exit Function
        End If

        Dim selectedItems As New List(Of Long)
        If presetItemId > 0 Then selectedItems.Add(presetItemId)
        Do
            Dim itemID As Long
            Using search As New FrmSearchItem With {.RememberStateKey = "FrmItemShortcutManager"}
                search.ShowDialog(Me)
                itemID = search.ItemID
            End Using
            ' Closing the search without a choice (ItemID 0 or less) ends the loop.
            If itemID <= 0 Then Exit Do
            If Not selectedItems.Contains(itemID) Then selectedItems.Add(itemID)
        Loop
        If selectedItems.Count = 0 Then Exit Function

        Dim connectionString = MedicalClinicalSql.ConnectionString
        Dim userNo = MedicalClinicalSql.UserNo()
        Dim itemIDs = selectedItems.ToArray()
        Await RunWriteAsync(Sub() SilaItemShortcutService.AddItems(connectionString, pageID, itemIDs, userNo),
                            "أُضيفت الأصناف إلى الصفحة.")
        ' Cleared so later code does not treat the item as still pending.
        FocusItemID = 0
    End Function

    ''' <summary>
    ''' Adds every item of one chosen category to the focused page. The item IDs are read
    ''' synchronously on the UI thread. An empty category only shows a message, and more than
    ''' CategoryConfirmLimit items require a confirmation that names the category path.
    ''' </summary>
    Private Async Sub BtnAddCategory_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddCategory.Click
        Dim pageID = SelectedPageID()
        If pageID <= 0 Then
            StatusLabel.Text = "أنشئ صفحة أولًا ثم أضف التصنيف إليها."
            Exit Sub
        End If

        Dim category = FrmItemCategoryTreeSelector.SelectCategory(
            Me, MedicalClinicalSql.ConnectionString, Nothing, False, "Default", False, 0)
        If category Is Nothing OrElse Not category.WasSelected OrElse category.CategoryID <= 0 Then Exit Sub

        Dim connectionString = MedicalClinicalSql.ConnectionString
        Dim itemIDs = SilaItemShortcutService.ReadCategoryItemIds(connectionString, category.CategoryID)
        If itemIDs.Length = 0 Then
            StatusLabel.Text = "لا توجد أصناف غير محذوفة في هذا التصنيف."
            Exit Sub
        End If
        If itemIDs.Length > CategoryConfirmLimit AndAlso
           Not Confirm("سيتم إضافة " & itemIDs.Length.ToString(Globalization.CultureInfo.CurrentCulture) &
                       " صنفًا من التصنيف [" & category.DisplayPath & "]. هل تريد المتابعة؟") Then Exit Sub

        Dim userNo = MedicalClinicalSql.UserNo()
        Await RunWriteAsync(Sub() SilaItemShortcutService.AddItems(connectionString, pageID, itemIDs, userNo),
                            "أُضيفت أصناف التصنيف إلى الصفحة.")
    End Sub

    ''' <summary>
    ''' Creates pages from several chosen categories in the current sheet's set or the company set.
    ''' The confirmation counts the items on a worker thread inside RunWriteAsync, so commands are
    ''' already disabled while it counts. The user is asked only when CategoryPageConfirmationText
    ''' returns text, and empty categories are listed in the status tooltip afterwards.
    ''' </summary>
    Private Async Sub BtnCreateCategoryPages_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCreateCategoryPages.Click
        If _busy OrElse _loadedSet Is Nothing OrElse Not _loadedSet.SchemaReady Then Exit Sub

        Dim connectionString = MedicalClinicalSql.ConnectionString
        Dim sheetId = SheetOrNull()
        Dim categoryIDs As Long()
        Try
            categoryIDs = FrmItemCategoryTreeSelector.SelectCategories(Me, connectionString)
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex,
                                                             "FrmItemShortcutManager.SelectCategories",
                                                             "تعذّر تحميل قائمة الفئات.")
            Exit Sub
        End Try
        If categoryIDs.Length = 0 Then Exit Sub

        Dim userNo = MedicalClinicalSql.UserNo()
        ' True only for a sheet that still shows company pages; it adds the warning that the sheet
        ' will stop showing them.
        Dim replacesCompanyPages = sheetId.HasValue AndAlso
                                    Not _loadedSet.UsesOwnPages AndAlso
                                    _loadedSet.Pages.Count > 0
        ' Assigned inside the worker lambda and read after the await; it stays Nothing when the
        ' user declines or the write fails.
        Dim pageResult As VelratoItemShortcutCategoryPagesResult = Nothing
        Await RunWriteAsync(
            Function()
                pageResult = SilaItemShortcutService.CreatePagesFromCategories(
                    connectionString, sheetId, categoryIDs, userNo)
                Return $"الصفحات الجديدة: {pageResult.CreatedPages}، الأصناف المضافة: {pageResult.AddedItems}." &
                       If(pageResult.EmptyCategories.Count > 0, $" فئات بلا أصناف: {pageResult.EmptyCategories.Count}.", "")
            End Function,
            Async Function()
                Dim itemCount = Await Task.Run(
                    Function()
                        Return SilaItemShortcutService.CountCategoryPageItems(connectionString, categoryIDs)
                    End Function)
                ' The form may have closed during the count; returning False cancels the write.
                If IsDisposed OrElse Disposing Then Return False
                Dim confirmationText = CategoryPageConfirmationText(itemCount, replacesCompanyPages)
                Return confirmationText.Length = 0 OrElse Confirm(confirmationText, "إنشاء صفحات من الفئات")
            End Function)
        ' This tooltip remains because RunWriteAsync clears the tooltip only when a run starts.
        If Not IsDisposed AndAlso pageResult IsNot Nothing AndAlso pageResult.EmptyCategories.Count > 0 Then
            StatusLabel.ToolTip = "الفئات التي لا تحتوي على أصناف: " & String.Join("، ", pageResult.EmptyCategories)
        End If
    End Sub

    ''' <summary>
    ''' Copies the company set (source Nothing) into the selected sheet after confirmation; the
    ''' company entry itself only gets a status hint.
    ''' </summary>
    Private Async Sub BtnCopySet_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCopySet.Click
        Dim sheetId = CurrentSheetID()
        If sheetId <= 0 Then
            StatusLabel.Text = "اختر دفترًا لنسخ مجموعة الشركة إليه."
            Exit Sub
        End If
        If Not Confirm("نسخ صفحات مجموعة الشركة وأزرارها إلى هذا الدفتر؟") Then Exit Sub
        Dim connectionString = MedicalClinicalSql.ConnectionString
        Dim userNo = MedicalClinicalSql.UserNo()
        Await RunWriteAsync(Sub() SilaItemShortcutService.CopySet(connectionString, Nothing, sheetId, userNo),
                            "نُسخت مجموعة الشركة إلى الدفتر.")
    End Sub

    ''' <summary>
    ''' Deletes the sheet's own set after confirmation; the prompt says the sheet goes back to the
    ''' company set.
    ''' </summary>
    Private Async Sub BtnDeleteSet_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnDeleteSet.Click
        Dim sheetId = CurrentSheetID()
        If sheetId <= 0 OrElse
           Not Confirm("هل تريد حذف مجموعة هذا الدفتر كاملة؟ سيعود الدفتر إلى مجموعة الشركة.") Then Exit Sub
        Dim connectionString = MedicalClinicalSql.ConnectionString
        Dim userNo = MedicalClinicalSql.UserNo()
        Await RunWriteAsync(Sub() SilaItemShortcutService.DeleteSet(connectionString, sheetId, userNo),
                            "حُذفت مجموعة الدفتر.")
    End Sub

    ''' <summary>
    ''' On its first call with a FocusItemID, this finds the page holding a button for that item,
    ''' then focuses that page and the button. If no page holds the item, it starts the add-items
    ''' flow with the item preset, unless no page exists at all.
    ''' </summary>
    Private Async Sub ApplyFocusItem()
        If _focusHandled OrElse FocusItemID <= 0 OrElse _loadedSet Is Nothing Then Exit Sub
        _focusHandled = True
        Dim focusItem = FocusItemID
        Dim page = _loadedSet.Pages.FirstOrDefault(Function(candidate)
                                                        Return candidate.Buttons.Any(Function(button) button.ItemID = focusItem)
                                                    End Function)
        If page Is Nothing Then
            ' StartAddItemsAsync needs a focused page, so it is skipped when there is none.
            If SelectedPageID() <= 0 AndAlso _loadedSet.Pages.Count <= 0 Then Exit Sub
            Await StartAddItemsAsync(focusItem)
            Exit Sub
        End If

        ' The page's table index is converted to a view handle, as in FillPages.
        For rowIndex = 0 To _pagesTable.Rows.Count - 1
            If CLng(_pagesTable.Rows(rowIndex)("PageID")) = page.IDNumber Then
                PagesView.FocusedRowHandle = PagesView.GetRowHandle(rowIndex)
                Exit For
            End If
        Next
        ' Called directly because this runs inside ReloadSetAsync, where _selectionChanging makes
        ' FocusedRowChanged skip its own refill.
        FillButtons()
        For rowIndex = 0 To _buttonsTable.Rows.Count - 1
            If CLng(_buttonsTable.Rows(rowIndex)("ItemID")) = focusItem Then
                ButtonsView.FocusedRowHandle = ButtonsView.GetRowHandle(rowIndex)
                Exit For
            End If
        Next
        UpdateCommandsState()
        FocusItemID = 0
    End Sub

#End Region

End Class
