''' <summary>
''' Registers external lab cases for one department and browses the cases already registered there,
''' in a single window with two views. Shown checks the department and permission, then loads the
''' department's tests into the inline lookup; until that succeeds, ready stays False and case
''' loading does nothing. In the new-case view the operator picks a source, fills the case fields,
''' and collects tests into the in-memory chosen table. SaveCase then builds a draft, registers it,
''' optionally posts a journal and prints tube labels, and either resets for the next case or
''' closes. The cases view reloads through a debounced timer and opens or prints the focused case
''' only after CaseContext confirms it belongs to this department. The Changed, SavedCount and
''' SavedRequestId values report to the host what was saved.
''' </summary>
Public Class FrmLabExternalRequest

Inherits DevExpress.XtraEditors.XtraForm

' The single department this window serves. Set by the host before showing; the window
' runs only when both a connection and a department are known.
Public Property ConnectionString As String = ""
''' <summary>
''' Must be positive by the time the window is shown, or Shown reports an error and disables saving
''' and the cases view.
''' </summary>
Public Property EiadaNo As Long
Public Property EiadaName As String = ""
''' <summary>
''' Set to the id of the most recent successful registration, and kept after the form resets for the
''' next case.
''' </summary>
Public Property SavedRequestId As Long

' The department's test list drives the inline entry lookup. Chosen tests live in an
' in-memory list (never committed rows) until Save, so canceling writes nothing.
Private tests As DataTable
''' <summary>
''' Created once and bound to the grid in the constructor; resets call Clear on it instead of
''' replacing it, so that binding stays valid.
''' </summary>
Private ReadOnly chosen As DataTable = NewChosenTable()

''' <summary>
''' Source chosen for new cases; zero means none chosen. It is separate from the source used to
''' filter the cases list.
''' </summary>
Private supplierTreeId As Long
''' <summary>
''' Source filter for the cases list; zero passes no source filter to ReadCases.
''' </summary>
Private filterSupplierTreeId As Long
''' <summary>
''' Non-zero from a successful Register until ResetForNextCase; while set, SaveCase refuses to
''' register again and HasUnsavedEntry reports False.
''' </summary>
Private pendingSavedId As Long
Private savedTotal As Integer
Private hasChanges As Boolean
Private ready As Boolean
''' <summary>
''' True while the code itself changes the lookup's value or data source, so the popup and add
''' handlers ignore that change.
''' </summary>
Private quickBinding As Boolean
''' <summary>
''' True while the code writes the birth or age editors, so AgeChanged and BirthChanged do not react
''' to their own writes.
''' </summary>
Private syncingBirth As Boolean
''' <summary>
''' True when the birth date shown was derived from the age, so clearing the age may clear it again.
''' </summary>
Private birthFromAge As Boolean
''' <summary>
''' Stays False until Load has set the default filter dates, so those assignments do not start the
''' search timer.
''' </summary>
Private filtersReady As Boolean
''' <summary>
''' Re-entrancy guard: a LoadCases call made while one is running returns at once.
''' </summary>
Private loadingCases As Boolean
''' <summary>
''' Set by the first Esc on an unsaved entry; the next Esc then closes. Edits, adds and picks set it
''' back to False.
''' </summary>
Private escapeArmed As Boolean

Public Sub New()
    InitializeComponent()
    ' The grid binds to the same chosen table for the form's lifetime.
    ChosenGrid.DataSource = chosen
End Sub

#Region "Properties"

' True when at least one case reached the database; for a dialog host to refresh on OK.
Public ReadOnly Property Changed() As Boolean
    Get
        ' Set by a registration and by opening a case's results; never reset within the instance.
        Return hasChanges
    End Get
End Property

' How many cases were saved in this form instance, for the host to confirm on close.
Public ReadOnly Property SavedCount() As Integer
    Get
        Return savedTotal
    End Get
End Property

#End Region

#Region "Loading & testable state cores"

Private ReadOnly Property CurrentUser() As Long
    Get
        ' Read on every access, not cached, so each service call passes the user number current at
        ' that moment.
        Return MedicalClinicalSql.UserNo()
    End Get
End Property

Private Sub LabToLabLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    ' Tints the case-name editor with a blend of the window and success colours so the required
    ' field stands out.
    VelratoWorkspaceThemeHelper.ApplySemanticBackground(CaseEditor,
        VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.SuccessColor, 0.18F))
    ' The cases filter starts as the last seven days up to today; both ends are compared by date
    ' only, through EditorDate.
    FilterFromEditor.EditValue = Date.Today.AddDays(-7)
    FilterToEditor.EditValue = Date.Today
    filtersReady = True
    ' Starts in the new-case view; at Load ready is still False, so no case loading happens yet.
    ShowView(False)
End Sub

' Everything that needs the department is deferred until the window actually shows, so the
' host has set EiadaNo first.
Private Sub RequestLoading(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
    Try
        ' The department check comes before the permission check, because the permission is tested
        ' against this department.
        If EiadaNo <= 0 Then
            Throw New InvalidOperationException("افتح النافذة من قائمة عمل قسم المختبر.")
        End If
        MedicalServicePermissions.Configure()
        If Not MedicalServicePermissions.IsAllowed("Document", CurrentUser, EiadaNo) Then
            Throw New UnauthorizedAccessException("ليس لديك صلاحية إدخال نتائج هذا القسم.")
        End If
        ' The test list is bound before ready is set, so a failed read leaves the window in its
        ' disabled state.
        BindTests(LabExternalRequestService.ReadTests(ConnectionString, EiadaNo, CurrentUser))
        ready = True
        SupplierEditor.Focus()
        SilaLabChrome.SetGuidance(StatusLabel,
                                  "اختر المصدر (Enter)، ثم اكتب اسم الحالة وأضف تحاليلها. تظهر الحالة بعد الحفظ في قائمة عمل" &
                                  If(EiadaName.Length > 0, " «" & EiadaName & "»", " القسم") & ".",
                                  LabGuidanceKind.Normal)
    Catch ex As Exception
        ' Any failure here leaves ready False and disables every save button and the cases view,
        ' so only closing remains.
        SilaLabChrome.SetGuidance(StatusLabel, ex.Message, LabGuidanceKind.Danger)
        BtnSaveNew.Enabled = False
        BtnSaveLabel.Enabled = False
        BtnSaveClose.Enabled = False
        ViewCasesButton.Enabled = False
    End Try
End Sub

#End Region

#Region "Chosen Test List"

' Pure so tests can assert the table shape without constructing the window.
Friend Shared Function NewChosenTable() As DataTable
    ' Column order matters only to the grid; ChosenIds and ChosenRow read ItemID by name.
    Dim table As New DataTable("ChosenTests")
    table.Columns.Add("ItemID", GetType(Long))
    table.Columns.Add("ExamNo", GetType(String))
    table.Columns.Add("DisplayName", GetType(String))
    table.Columns.Add("Remove", GetType(String))

    Return table
End Function

''' <summary>
''' Builds the distinct, positive test ids in row order. Deleted or null rows and ids of zero or
''' below are skipped; for example, rows 5, 5, 0, 7 give the list 5, 7.
''' </summary>
Friend Shared Function ChosenIds(ByVal chosenTests As DataTable) As List(Of Long)
    If chosenTests Is Nothing Then
        Throw New InvalidOperationException("تعذر تحميل قائمة التحاليل؛ أعد فتح الشاشة.")
    End If

    Dim ids As New List(Of Long)
    For Each row As DataRow In chosenTests.Rows
        ' A Deleted row cannot be read by column, so the state check must come before the null
        ' check.
        If row.RowState <> DataRowState.Deleted AndAlso Not row.IsNull("ItemID") Then
            Dim id As Long = Convert.ToInt64(row("ItemID"), System.Globalization.CultureInfo.InvariantCulture)
            ' Contains keeps the first occurrence of a repeated id and drops the rest.
            If id > 0 AndAlso Not ids.Contains(id) Then ids.Add(id)
        End If
    Next

    Return ids
End Function

''' <summary>
''' Replaces the department's test list used both by the popup and by AddChosenTest's membership
''' check.
''' </summary>
Friend Sub BindTests(ByVal source As DataTable)
    If source Is Nothing Then
        Throw New InvalidOperationException("تعذر تحميل قائمة التحاليل؛ أعد فتح الشاشة.")
    End If
    ' The list is prepared only when either lookup column is absent, so a table that already has
    ' both is bound unchanged.
    If Not source.Columns.Contains("SearchText") OrElse Not source.Columns.Contains("DisplayName") Then
        LabExternalRequestService.PrepareTestLookup(source)
    End If

    ' Clearing EditValue while bound could look like a pick to QuickClosed; the flag makes that
    ' handler and AddTestFromEditor return early.
    quickBinding = True
    Try
        tests = source
        QuickLookup.Properties.DataSource = source
        QuickLookup.EditValue = Nothing
    Finally
        quickBinding = False
    End Try
End Sub

''' <summary>
''' Requires the test list to be loaded, so a save on a window whose Shown failed stops with the
''' load message instead of an empty list.
''' </summary>
Friend Function ChosenTestIds() As List(Of Long)
    If tests Is Nothing Then
        Throw New InvalidOperationException("تعذر تحميل قائمة التحاليل؛ أعد فتح الشاشة.")
    End If

    Return ChosenIds(chosen)
End Function

''' <summary>
''' Finds the chosen row for an id, or Nothing; rows with a null ItemID are ignored.
''' </summary>
Private Function ChosenRow(ByVal itemId As Long) As DataRow
    Return chosen.Rows.Cast(Of DataRow)().
        FirstOrDefault(Function(candidate As DataRow) _
            Not candidate.IsNull("ItemID") AndAlso
            Convert.ToInt64(candidate("ItemID"), System.Globalization.CultureInfo.InvariantCulture) = itemId)
End Function

''' <summary>
''' Adds one department test to the case and reports True only when a row was added; every refusal
''' also writes its reason to the status line.
''' </summary>
Friend Function AddChosenTest(ByVal itemId As Long) As Boolean
    If tests Is Nothing Then
        Throw New InvalidOperationException("تعذر تحميل قائمة التحاليل؛ أعد فتح الشاشة.")
    End If
    ' Ids of zero or below are ignored quietly, with no guidance shown.
    If itemId <= 0 Then Return False

    ' The id must belong to the department's loaded list; a value not in that list is refused with
    ' a warning.
    Dim match As DataRow = tests.Rows.Cast(Of DataRow)().
        FirstOrDefault(Function(candidate As DataRow) _
            candidate.RowState <> DataRowState.Deleted AndAlso
            Not candidate.IsNull("ItemID") AndAlso
            Convert.ToInt64(candidate("ItemID"), System.Globalization.CultureInfo.InvariantCulture) = itemId)
    If match Is Nothing Then
        SilaLabChrome.SetGuidance(StatusLabel, "هذا التحليل ليس من تحاليل القسم.", LabGuidanceKind.Warning)
        Return False
    End If

    ' Uses DisplayName when the list has that column, otherwise falls back to ItemName.
    Dim displayName As String = Convert.ToString(
        match(If(tests.Columns.Contains("DisplayName"), "DisplayName", "ItemName")), System.Globalization.CultureInfo.CurrentCulture).Trim()
    Dim duplicate As DataRow = ChosenRow(itemId)
    If duplicate IsNot Nothing Then
        ' A duplicate entry focuses the existing row instead of adding it again.
        ChosenView.FocusedRowHandle = ChosenView.GetRowHandle(chosen.Rows.IndexOf(duplicate))
        SilaLabChrome.SetGuidance(StatusLabel, "«" & displayName & "» مضاف من قبل في هذه الحالة.", LabGuidanceKind.Warning)
        Return False
    End If
    ' The cap is checked after the duplicate check, so re-entering a test already present on a
    ' full case still focuses it instead of showing the limit warning.
    If chosen.Rows.Count >= 100 Then
        SilaLabChrome.SetGuidance(StatusLabel, "الحالة لا تحمل أكثر من " &
                                  100.ToString(System.Globalization.CultureInfo.CurrentCulture) & " تحليل.", LabGuidanceKind.Warning)
        Return False
    End If

    ' A missing ExamNo column gives an empty exam number.
    Dim examNo As String = If(tests.Columns.Contains("ExamNo"),
        Convert.ToString(match("ExamNo"), System.Globalization.CultureInfo.InvariantCulture).Trim(), "")
    Dim row As DataRow = chosen.NewRow()
    row("ItemID") = itemId
    ' An exam number of "0" is shown as blank.
    row("ExamNo") = If(examNo = "0", "", examNo)
    row("DisplayName") = displayName
    row("Remove") = ""
    chosen.Rows.Add(row)

    ' The new row is always the last, so it gets focus and the grid scrolls to it.
    ChosenView.FocusedRowHandle = ChosenView.GetRowHandle(chosen.Rows.Count - 1)
    ' Adding a test counts as an edit, so a pending Esc confirmation is cancelled.
    escapeArmed = False
    SilaLabChrome.SetGuidance(StatusLabel, "أُضيف «" & displayName & "»؛ تحاليل الحالة: " &
                              chosen.Rows.Count.ToString(System.Globalization.CultureInfo.CurrentCulture) & ".",
                              LabGuidanceKind.Normal)
    Return True
End Function

''' <summary>
''' Removes by test id and returns False when that id is not in the case.
''' </summary>
Friend Function RemoveChosenTest(ByVal itemId As Long) As Boolean
    Dim row As DataRow = ChosenRow(itemId)
    If row Is Nothing Then Return False

    Dim displayName As String = Convert.ToString(row("DisplayName"), System.Globalization.CultureInfo.CurrentCulture)
    ' The grid can be mid-edit on this row; close the editor before removing the
    ' underlying row to avoid a stale editor still pointing at a deleted DataRow.
    ChosenView.CloseEditor()
    ' Remove takes the row out of the table entirely instead of leaving it marked Deleted.
    chosen.Rows.Remove(row)
    SilaLabChrome.SetGuidance(StatusLabel, "حُذف «" & displayName & "»؛ تحاليل الحالة: " &
                              chosen.Rows.Count.ToString(System.Globalization.CultureInfo.CurrentCulture) & ".",
                              LabGuidanceKind.Normal)
    Return True
End Function

' Name lookup: type part of a test name or number, Enter adds it.
Private Sub QuickPopupFilter(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.PopupFilterEventArgs) Handles QuickLookup.PopupFilter
    ' A blank search keeps the lookup's own criteria; any text is replaced by the shared
    ' quick-entry criteria.
    If Not String.IsNullOrWhiteSpace(e.SearchText) Then
        e.SuppressSearchCriteria = True
        e.Criteria = VelratoQuickEntry.PopupCriteria(e.SearchText)
    End If
End Sub

Private Sub QuickClosed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ClosedEventArgs) Handles QuickLookup.Closed
    ' Only a normal close, which is a pick, adds a test; cancelled closes and the form's own
    ' rebinding are ignored, and BeginInvoke needs a window handle.
    If quickBinding OrElse e.CloseMode <> DevExpress.XtraEditors.PopupCloseMode.Normal OrElse
       Not IsHandleCreated Then Return

    ' Deferred so the add runs after the lookup has committed its value.
    BeginInvoke(New Action(AddressOf AddTestFromEditor))
End Sub

Private Sub QuickKey(ByVal sender As Object, ByVal e As KeyEventArgs) Handles QuickLookup.KeyDown
    VelratoQuickEntry.HandleSuggestEnter(
        QuickLookup, e, AddressOf AddTestFromEditor, AddressOf QuickWithoutPick, AddressOf OpenTestList)
End Sub

''' <summary>
''' Called when Enter finds no matching test: empty text opens the full list, while other text is
''' warned about and selected so it can be retyped.
''' </summary>
Private Sub QuickWithoutPick()
    If If(QuickLookup.Text, String.Empty).Trim().Length = 0 Then
        OpenTestList()
        Return
    End If
    SilaLabChrome.SetGuidance(StatusLabel, "لا يوجد في القسم تحليل بهذا الاسم أو الرقم.", LabGuidanceKind.Warning)
    QuickLookup.SelectAll()
End Sub

Private Sub OpenTestList()
    ' Opens the popup only when the list is loaded and the popup is not already open.
    If tests IsNot Nothing AndAlso Not QuickLookup.IsPopupOpen Then QuickLookup.ShowPopup()
End Sub

' Runs after the popup has closed, so the value read here is already final.
Private Sub AddTestFromEditor()
    ' quickBinding stops the code's own resets from adding, and IsDisposed covers a deferred call
    ' that runs after the window closed.
    If quickBinding OrElse IsDisposed Then Return
    Dim picked As Object = QuickLookup.EditValue
    If picked Is Nothing OrElse Convert.IsDBNull(picked) Then Return
    Try
        ' The return value is not needed here, because AddChosenTest already reports any refusal
        ' on the status line.
        AddChosenTest(Convert.ToInt64(picked, System.Globalization.CultureInfo.InvariantCulture))
    Catch ex As Exception
        SilaLabChrome.SetGuidance(StatusLabel, ex.Message, LabGuidanceKind.Danger)
    Finally
        ' Reset without reopening the popup; the user's next Enter starts the next search.
        quickBinding = True
        Try
            QuickLookup.EditValue = Nothing
        Finally
            quickBinding = False
        End Try
        ' Focus returns to the lookup only in the new-case view, so a deferred add does not pull
        ' focus out of the cases view.
        If NewCasePanel.Visible Then QuickLookup.Focus()
    End Try
End Sub

' The inline button captures the ItemID first and removes by id once the click is done,
' instead of relying on row/cell coordinates.
Private Sub RemoveButtonClicked(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RemoveButtonEdit.ButtonClick
    ' The focused row is taken to be the row whose button was pressed.
    Dim row As DataRow = ChosenView.GetFocusedDataRow()
    If row Is Nothing OrElse row.IsNull("ItemID") Then Return

    Dim itemId As Long = Convert.ToInt64(row("ItemID"), System.Globalization.CultureInfo.InvariantCulture)
    ' Without a window handle BeginInvoke cannot queue the call, so removal then happens at once.
    If IsHandleCreated Then
        BeginInvoke(New Action(Sub() RemoveChosenTest(itemId)))
    Else
        RemoveChosenTest(itemId)
    End If
End Sub

Private Sub ChosenKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ChosenView.KeyDown
    ' Only plain Delete removes a test; Delete with any modifier goes to the grid.
    If e.KeyCode <> Keys.Delete OrElse e.Modifiers <> Keys.None Then Return

    Dim selectedRow As DataRow = ChosenView.GetFocusedDataRow()
    If selectedRow Is Nothing OrElse selectedRow.IsNull("ItemID") Then Return

    ' Marked handled so the grid does not also process the key.
    e.Handled = True
    RemoveChosenTest(Convert.ToInt64(selectedRow("ItemID"), System.Globalization.CultureInfo.InvariantCulture))
End Sub

#End Region

#Region "Supplier & Sex"

' Suppliers are searched under the configured supplier tree node when one is set.
Friend Shared Sub ConfigureSupplierSearch(ByVal search As FrmSearchTree)
    ' A supplier node is used only when the module row exists, has the TreeID_Supplier column and
    ' the value is not null.
    If TelvaBexModule.TreeDr IsNot Nothing AndAlso
       TelvaBexModule.TreeDr.Table.Columns.Contains("TreeID_Supplier") AndAlso
       Not IsDBNull(TelvaBexModule.TreeDr("TreeID_Supplier")) Then
        search.UseCardRoots(FrmSearchTree.CardRootMatch.ParentOrThirdLevel,
                            New Long() {Convert.ToInt64(TelvaBexModule.TreeDr("TreeID_Supplier"), System.Globalization.CultureInfo.InvariantCulture)})
        ' Lists the entries whose TreeID_3 or parent equals the configured supplier node; the id
        ' is converted to a number before it is put into the SQL text.
        search.SQLConditional = "WHERE (TreeID_3=" & Convert.ToInt64(TelvaBexModule.TreeDr("TreeID_Supplier"), System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture) &
                                " OR TreeParentID=" & Convert.ToInt64(TelvaBexModule.TreeDr("TreeID_Supplier"), System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
    Else
        ' Without a configured node the search lists only nodes that are no row's parent in
        ' TblTree, that is leaf nodes.
        search.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
    End If
    search.SubLedgerRole = VelratoSubLedgerPickRole.Party
    search.SubLedgerTypeHint = "Supplier"
End Sub

''' <summary>
''' Shows the tree search dialog and reports True with the picked id and name, or False when the
''' dialog returns a TreeID of zero.
''' </summary>
Private Function PickSource(ByRef pickedId As Long, ByRef pickedName As String) As Boolean
    Using pick As New FrmSearchTree()
        ConfigureSupplierSearch(pick)
        pick.ShowDialog(Me)
        If pick.TreeID = 0 Then Return False
        pickedId = pick.TreeID
        pickedName = pick.TreeName
        Return True
    End Using
End Function

''' <summary>
''' Shared by the source button and by Enter or F4 in the source field; on a pick, focus moves on to
''' the case name.
''' </summary>
Private Sub PickSupplier()
    Dim id As Long, sourceName As String = ""
    If PickSource(id, sourceName) Then
        supplierTreeId = id
        SupplierEditor.Text = sourceName
        escapeArmed = False ' A deliberate choice disarms the pending discard confirmation.
        CaseEditor.Focus()
    End If
End Sub

Private Sub SupplierButton(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SupplierEditor.ButtonClick
    ' The clear button only resets the source; it does not move focus.
    If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Delete Then
        supplierTreeId = 0
        SupplierEditor.Text = String.Empty
    Else
        PickSupplier()
    End If
End Sub

Private Sub SupplierKey(ByVal sender As Object, ByVal e As KeyEventArgs) Handles SupplierEditor.KeyDown
    If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.F4 Then
        e.Handled = True
        e.SuppressKeyPress = True
        ' Enter with a source already set moves to the case name; F4, or Enter with no source,
        ' opens the picker.
        If e.KeyCode = Keys.Enter AndAlso supplierTreeId > 0 Then
            CaseEditor.Focus()
        Else
            PickSupplier()
        End If
    End If
End Sub

' Enter on any field advances the keyboard-only flow; the last field hands off to the
' test entry. A popup editor keeps Enter while its popup is open.
Private Sub EntryKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
        Handles CaseEditor.KeyDown, SexEditor.KeyDown, BirthEditor.KeyDown, AgeEditor.KeyDown, NoteEditor.KeyDown
    ' Enter moves through the fields in order: case name, sex, birth date, age, note, then the
    ' test lookup.
    If e.KeyCode <> Keys.Enter OrElse e.Modifiers <> Keys.None Then Return
    Dim edit As DevExpress.XtraEditors.PopupBaseEdit = TryCast(sender, DevExpress.XtraEditors.PopupBaseEdit)
    ' While an editor's popup is open, Enter is left to the popup to confirm its choice.
    If edit IsNot Nothing AndAlso edit.IsPopupOpen Then Return

    e.Handled = True
    e.SuppressKeyPress = True
    If sender Is CaseEditor Then
        SexEditor.Focus()
    ElseIf sender Is SexEditor Then
        BirthEditor.Focus()
    ElseIf sender Is BirthEditor Then
        AgeEditor.Focus()
    ElseIf sender Is AgeEditor Then
        NoteEditor.Focus()
    Else
        QuickLookup.Focus()
    End If
End Sub

Private Sub CaseNameChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CaseEditor.EditValueChanged
    ' Any edit re-arms the discard confirmation.
    escapeArmed = False
End Sub

#End Region

#Region "Birth date & age sync"

''' <summary>
''' Uses January 1 of today's year minus the age; for example an age of 30 in year Y gives January 1
''' of Y minus 30.
''' </summary>
Friend Shared Function BirthDateFromAge(ByVal years As Integer, ByVal today As Date) As Date
    Return New Date(today.Year - years, 1, 1)
End Function

''' <summary>
''' Empty means null, DBNull, or a value whose text is blank.
''' </summary>
Private Function BirthIsEmpty() As Boolean
    Return BirthEditor.EditValue Is Nothing OrElse Convert.IsDBNull(BirthEditor.EditValue) OrElse
           String.IsNullOrWhiteSpace(Convert.ToString(BirthEditor.EditValue, System.Globalization.CultureInfo.CurrentCulture))
End Function

' Typing an age fills an empty birth date with Jan 1 of the derived year. A fully known
' birth date is never overwritten; clearing the age clears only an age-derived date.
Private Sub AgeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AgeEditor.EditValueChanged
    ' Returns when the code itself is writing the editors, such as during a reset.
    If syncingBirth Then Return

    Dim years As Integer
    ' NumberStyles.None accepts digits only, so "40" is valid while "-3", "4.5" or "40 y" are not;
    ' a valid age is 1 to 130.
    Dim valid As Boolean = Integer.TryParse((If(AgeEditor.Text, String.Empty)).Trim(), System.Globalization.NumberStyles.None, System.Globalization.CultureInfo.InvariantCulture, years) AndAlso
                           years > 0 AndAlso years <= 130
    ' A birth date the operator entered stays; only an empty or age-derived date is replaced.
    If Not BirthIsEmpty() AndAlso Not birthFromAge Then Return

    syncingBirth = True
    Try
        If valid Then
            BirthEditor.EditValue = BirthDateFromAge(years, Date.Today)
            birthFromAge = True
        ElseIf birthFromAge Then
            BirthEditor.EditValue = Nothing
            birthFromAge = False
        End If
    Finally
        syncingBirth = False
    End Try
End Sub

' A date typed or picked by the operator takes precedence over the derived age date.
Private Sub BirthChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BirthEditor.EditValueChanged
    If syncingBirth Then Return
    ' Any date change made by the operator, including clearing it, stops later age edits from
    ' replacing the date.
    birthFromAge = False
End Sub

#End Region

#Region "Registration"

Private Sub SaveClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSaveNew.Click
    SaveCase(AfterSave.NextCase)
End Sub

Private Sub SaveLabelClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSaveLabel.Click
    SaveCase(AfterSave.LabelThenNextCase)
End Sub

Private Sub SaveCloseClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSaveClose.Click
    SaveCase(AfterSave.CloseWindow)
End Sub

''' <summary>
''' Chooses what SaveCase does after a successful registration: reset for the next case, print
''' labels and then reset, or close.
''' </summary>
Private Enum AfterSave
    NextCase
    LabelThenNextCase
    CloseWindow
End Enum

''' <summary>
''' The first failing check, in the order source, case name, tests, sets the guidance and focuses
''' that field.
''' </summary>
Private Function EntryIsComplete() As Boolean
    ' Read before the other checks, so a test list that never loaded throws into SaveCase's error
    ' handling.
    Dim itemIds As List(Of Long) = ChosenTestIds()
    If supplierTreeId <= 0 Then
        SilaLabChrome.SetGuidance(StatusLabel, "اختر المصدر أولًا: المختبر أو المستشفى المرسل.", LabGuidanceKind.Warning)
        SupplierEditor.Focus()
        Return False
    End If
    If CaseEditor.Text.Trim().Length = 0 Then
        SilaLabChrome.SetGuidance(StatusLabel, "اكتب اسم الحالة.", LabGuidanceKind.Warning)
        CaseEditor.Focus()
        Return False
    End If
    If itemIds.Count = 0 Then
        SilaLabChrome.SetGuidance(StatusLabel, "أضف تحليلًا واحدًا على الأقل من سطر «إضافة تحليل».", LabGuidanceKind.Warning)
        QuickLookup.Focus()
        Return False
    End If
    Return True
End Function

Private Function BuildDraft() As LabExternalRequestService.Draft
    Dim draft As New LabExternalRequestService.Draft() With {
        .SupplierTreeID = supplierTreeId,
        .CaseName = CaseEditor.Text.Trim(),
        .Sex = If(SexEditor.EditValue Is Nothing, "", Convert.ToString(SexEditor.EditValue, System.Globalization.CultureInfo.InvariantCulture)),
        .Note = NoteEditor.Text.Trim(),
        .EiadaNo = EiadaNo}
    ' The birth date is sent only when the editor has a value; otherwise the draft's default
    ' stays.
    If Not BirthIsEmpty() Then draft.BirthDate = CDate(BirthEditor.EditValue)
    draft.ItemIds.AddRange(ChosenTestIds())
    Return draft
End Function

''' <summary>
''' Registers once, then runs the follow-up steps; the operation evidence records the Validate,
''' Save, Post and Display steps and is disposed in every path.
''' </summary>
Private Sub SaveCase(ByVal followUp As AfterSave)
    Dim operation As VelratoOperationEvidence = VelratoOperationEvidence.BeginOperation(GetType(FrmLabExternalRequest))
    Try
        ' A case already registered and not yet reset is never registered again by another Save
        ' press.
        If pendingSavedId > 0 Then
            SilaLabChrome.SetGuidance(StatusLabel, "الحالة رقم " & pendingSavedId.ToString(System.Globalization.CultureInfo.CurrentCulture) &
                                      " محفوظة بالفعل. راجعها من «الحالات المسجلة»؛ لبدء حالة جديدة اضغط «مسح».", LabGuidanceKind.Normal)
            Return
        End If

        operation.StartStep(VelratoOperationStep.Validate)
        If Not EntryIsComplete() Then Return
        Dim draft As LabExternalRequestService.Draft = BuildDraft()

        operation.StartStep(VelratoOperationStep.Save)
        pendingSavedId = LabExternalRequestService.Register(ConnectionString, draft, CurrentUser)
        ' Reaching this block means the database already holds the case, so a later failure must
        ' not lead to registering it again.
        If pendingSavedId > 0 Then
            ' The case is now durable; count it before the post-save steps begin.
            SavedRequestId = pendingSavedId
            savedTotal += 1
            hasChanges = True
            operation.ConfirmSucceeded()
        End If

        operation.StartStep(VelratoOperationStep.Post)
        ' Post the journal when the settings ask for it.
        Dim posted As String = ""
        Dim settings As LabExternalRequestService.Settings = LabExternalRequestService.ReadSettings(ConnectionString)
        ' A journal is posted only when the settings ask for posting and the price source is not
        ' zero.
        If settings.PostJournal AndAlso settings.PriceSource <> 0 Then
            ' Post only when the current user may post external lab journals.
            If CurrentUser = 0 OrElse SilaPermissionEvaluator.CanExecute("hospital.lab.external-post", False) Then
                Dim journal As Long = LabExternalJournalPoster.Post(ConnectionString, pendingSavedId, CurrentUser)
                ' The journal number is added to the feedback only when the poster returns a
                ' positive id.
                If journal > 0 Then posted = " ورُحِّل قيدها المالي رقم " & journal.ToString(System.Globalization.CultureInfo.CurrentCulture) & "."
            End If
        End If

        ' Labels print only for Save and Label; a printing failure falls into the catch as a
        ' post-save failure.
        Dim labelFeedback As String = If(followUp = AfterSave.LabelThenNextCase,
            PrintCaseLabels(pendingSavedId), "")

        operation.StartStep(VelratoOperationStep.Display)
        Dim feedback As String = "سُجّلت الحالة رقم " & pendingSavedId.ToString(System.Globalization.CultureInfo.CurrentCulture) &
            " لـ «" & draft.CaseName & "»." & posted & labelFeedback

        If followUp = AfterSave.CloseWindow Then
            SilaLabChrome.SetGuidance(StatusLabel, feedback, LabGuidanceKind.Success)
            ' The dialog result is set before Close so the host sees OK.
            DialogResult = DialogResult.OK
            Close()
        Else
            ' The reset clears pendingSavedId and the case fields but keeps the source for the
            ' next case.
            ResetForNextCase()
            SilaLabChrome.SetGuidance(StatusLabel, feedback & " اكتب الحالة التالية من المصدر نفسه.", LabGuidanceKind.Success)
        End If
    Catch ex As Exception
        ' Once the case is saved, a later failure only warns; the operator resumes from the
        ' saved case instead of registering it again.
        operation.MarkUnknown()
        ' The wording depends on whether the case was saved; after a save the operator is told to
        ' review it and not register it again.
        Dim message As String = If(pendingSavedId > 0,
            "حُفظت الحالة رقم " & pendingSavedId.ToString(System.Globalization.CultureInfo.CurrentCulture) &
            "، وتعذرت الخطوة التالية. راجعها من «الحالات المسجلة» ولا تعِد تسجيلها.",
            "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
        ' Without a saved case, the status line shows the raw exception text.
        SilaLabChrome.SetGuidance(StatusLabel, If(pendingSavedId > 0, message, ex.Message), LabGuidanceKind.Danger)
        FrmVelratoErrorDetails.ShowFailureWithSeverity(
            message, ex, "FrmLabExternalRequest.SaveClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
    Finally
        operation.Dispose()
    End Try
End Sub

Private Function PrintCaseLabels(ByVal requestId As Long) As String
    ' Re-reads the saved case by searching the department's cases for its id with no source or
    ' date filter, then keeps the row whose RequestID matches exactly.
    Dim row As DataRow = LabExternalRequestService.ReadCases(ConnectionString, EiadaNo, 0, Nothing, Nothing, requestId.ToString(System.Globalization.CultureInfo.InvariantCulture), "All", CurrentUser).
        Rows.Cast(Of DataRow)().FirstOrDefault(Function(candidate) Convert.ToInt64(candidate("RequestID"), System.Globalization.CultureInfo.InvariantCulture) = requestId)
    If row Is Nothing Then Throw New InvalidOperationException("تعذرت قراءة الحالة المحفوظة لطباعة ملصقها.")
    ' Make sure the case has its tubes, mark registered ones collected, then print their labels.
    Dim tubes As List(Of LabSpecimenRecord) = LabResultService.EnsureRequestTubes(CaseContext(row), CurrentUser, True)
    ' When the case has no tubes, nothing is printed and the feedback is empty.
    If tubes.Count = 0 Then Return ""

    For Each item As LabSpecimenRecord In tubes
        ' Only tubes still in Registered status are marked collected; other statuses are left as
        ' they are.
        If item.SpecimenStatus = "Registered" Then
            LabResultService.SetSpecimenCollected(ConnectionString, item.IDNumber, CurrentUser)
        End If
    Next
    LabResultPrinting.PrintSpecimenLabels(
        ConnectionString, tubes.Select(Function(item) item.IDNumber).ToList(), CurrentUser, Me, False)
    ' The sample codes are listed in tube order, separated by the Arabic comma.
    Return " ملصق العينة: " & String.Join("، ", tubes.Select(Function(item) item.SampleCode)) & "."
End Function

''' <summary>
''' Clears everything about the case except the source, so that several cases from one source are
''' entered in a row.
''' </summary>
Friend Sub ResetForNextCase()
    ChosenView.CloseEditor()
    pendingSavedId = 0
    ' syncingBirth keeps the age and birth handlers from reacting while the fields are cleared;
    ' birthFromAge is reset explicitly afterwards.
    syncingBirth = True
    Try
        CaseEditor.Text = String.Empty
        SexEditor.SelectedIndex = 0
        BirthEditor.EditValue = Nothing
        AgeEditor.Text = String.Empty
        NoteEditor.Text = String.Empty
    Finally
        syncingBirth = False
    End Try
    birthFromAge = False
    ' Clear empties the bound table, so the grid shows no tests without rebinding.
    chosen.Clear()
    quickBinding = True
    Try
        QuickLookup.EditValue = Nothing
    Finally
        quickBinding = False
    End Try
    escapeArmed = False
    ' Next case from the same source starts with the name itself.
    If NewCasePanel.Visible Then CaseEditor.Focus()
End Sub

Private Sub ClearClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnClear.Click
    ResetForNextCase()
    ' Unlike a reset after saving, Clear also drops the source, so the next entry starts from
    ' source selection.
    supplierTreeId = 0
    SupplierEditor.Text = String.Empty
    If NewCasePanel.Visible Then SupplierEditor.Focus()
    SilaLabChrome.SetGuidance(StatusLabel, "مُسح النموذج؛ اختر المصدر وأدخل حالة جديدة.", LabGuidanceKind.Normal)
End Sub

#End Region

#Region "View switching & case search"

Private Sub ViewChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles ViewNewButton.CheckedChanged, ViewCasesButton.CheckedChanged
    ' Both buttons raise CheckedChanged on a switch; only the one becoming checked acts, and
    ' nothing happens before the window handle exists.
    If IsHandleCreated AndAlso DirectCast(sender, DevExpress.XtraEditors.CheckButton).Checked Then
        ShowView(sender Is ViewCasesButton)
    End If
End Sub

''' <summary>
''' Switches between the new-case and cases views, then sets focus for the view that is now shown.
''' </summary>
Friend Sub ShowView(ByVal showCases As Boolean)
    ' Toggle the panels and commands together with layout updates suspended so the switch
    ' repaints once.
    Commands.SuspendLayout()
    Try
        NewCasePanel.Visible = Not showCases
        CasesPanel.Visible = showCases
        BtnSaveNew.Visible = Not showCases
        BtnSaveLabel.Visible = Not showCases
        BtnSaveClose.Visible = Not showCases
        BtnClear.Visible = Not showCases
        BtnOpenResults.Visible = showCases
        BtnPrintResult.Visible = showCases
        BtnRefresh.Visible = showCases
    Finally
        Commands.ResumeLayout()
    End Try
    ' The cases view reloads every time it is shown; the new-case view focuses the case name when
    ' a source is already chosen, otherwise the source.
    If showCases Then
        LoadCases()
        FilterSearchEditor.Focus()
    ElseIf supplierTreeId > 0 Then
        CaseEditor.Focus()
    Else
        SupplierEditor.Focus()
    End If
End Sub

''' <summary>
''' Returns the date part of the editor's value, or Nothing when the editor is empty, so ReadCases
''' gets an unbounded end.
''' </summary>
Private Shared Function EditorDate(ByVal editor As DevExpress.XtraEditors.DateEdit) As Date?
    Dim editorValue As Object = editor.EditValue
    If editorValue Is Nothing OrElse Convert.IsDBNull(editorValue) OrElse
       String.IsNullOrWhiteSpace(Convert.ToString(editorValue, System.Globalization.CultureInfo.CurrentCulture)) Then
        Return Nothing
    End If
    Return Convert.ToDateTime(editorValue, System.Globalization.CultureInfo.CurrentCulture).Date
End Function

Private Function FocusedCase() As DataRow
    Return CasesView.GetFocusedDataRow()
End Function

Private Sub LoadCases()
    ' Does nothing before Shown succeeded or while a load is already running.
    If Not ready OrElse loadingCases Then Return
    loadingCases = True
    ' Stops any pending debounced reload, since this load already uses the current filters.
    SearchTimer.Stop()
    Dim focused As DataRow = FocusedCase()
    ' The focused case's id is taken before the data source is replaced, so the same case can be
    ' focused again afterwards.
    Dim keepRequestId As Long = If(focused Is Nothing, 0,
                                   Convert.ToInt64(focused("RequestID"), System.Globalization.CultureInfo.InvariantCulture))
    Try
        Me.UseWaitCursor = True
        Dim dt As DataTable = LabExternalRequestService.ReadCases(
            ConnectionString, EiadaNo, filterSupplierTreeId,
            EditorDate(FilterFromEditor), EditorDate(FilterToEditor),
            FilterSearchEditor.Text,
            Convert.ToString(FilterStateEditor.EditValue, System.Globalization.CultureInfo.InvariantCulture), CurrentUser)
        CasesGrid.DataSource = dt
        If keepRequestId > 0 Then
            ' LocateByValue returns a negative handle when that case is no longer in the filtered
            ' result; focus is then left to the grid.
            Dim index As Integer = CasesView.LocateByValue("RequestID", keepRequestId)
            If index >= 0 Then
                CasesView.FocusedRowHandle = index
                CasesView.MakeRowVisible(index)
            End If
        End If
        Dim summary As String =
            If(dt.Rows.Count = 0, "لا حالات بهذا البحث؛ غيّر المدة أو المصدر أو نص البحث.",
               dt.Rows.Count.ToString(System.Globalization.CultureInfo.CurrentCulture) & " حالة." &
               If(dt.Rows.Count >= 500, " تظهر أحدث 500 حالة؛ ضيّق البحث لرؤية الأقدم.", ""))
        SilaLabChrome.SetGuidance(StatusLabel, summary, LabGuidanceKind.Normal)
    Catch ex As ArgumentException
        SilaLabChrome.SetGuidance(StatusLabel, ex.Message, LabGuidanceKind.Warning)
    Catch ex As Exception
        CasesGrid.DataSource = Nothing
        SilaLabChrome.SetGuidance(StatusLabel, "تعذر تحميل الحالات: " & ex.Message, LabGuidanceKind.Danger)
    Finally
        Me.UseWaitCursor = False
        loadingCases = False
        ' Run in every path so the Open and Print buttons match whatever row is now focused.
        UpdateCaseActions()
    End Try
End Sub

Private Sub FilterChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles FilterSearchEditor.EditValueChanged, FilterStateEditor.SelectedIndexChanged,
                FilterFromEditor.EditValueChanged, FilterToEditor.EditValueChanged
    ' Each filter change restarts the timer, so a burst of typing causes one reload once the input
    ' pauses.
    If filtersReady AndAlso ready AndAlso CasesPanel.Visible Then
        SearchTimer.Stop()
        SearchTimer.Start()
    End If
End Sub

Private Sub SearchTimerTick(ByVal sender As Object, ByVal e As EventArgs) Handles SearchTimer.Tick
    SearchTimer.Stop()
    ' A tick that arrives after the window closed or the view switched does nothing.
    If Not IsDisposed AndAlso CasesPanel.Visible Then LoadCases()
End Sub

Private Sub FilterSupplierButton(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles FilterSupplierEditor.ButtonClick
    If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Delete Then
        filterSupplierTreeId = 0
        FilterSupplierEditor.Text = String.Empty
        ' Clearing or picking a source filter reloads at once instead of through the timer.
        LoadCases()
    Else
        PickFilterSupplier()
    End If
End Sub

Private Sub FilterSupplierKey(ByVal sender As Object, ByVal e As KeyEventArgs) Handles FilterSupplierEditor.KeyDown
    If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.F4 Then
        e.Handled = True
        e.SuppressKeyPress = True
        PickFilterSupplier()
    End If
End Sub

Private Sub PickFilterSupplier()
    Dim id As Long, sourceName As String = ""
    If PickSource(id, sourceName) Then
        filterSupplierTreeId = id
        FilterSupplierEditor.Text = sourceName
        LoadCases()
    End If
End Sub

#End Region

#Region "Case actions"

Private Sub UpdateCaseActions() Handles CasesView.FocusedRowChanged
    Dim focused As DataRow = FocusedCase()
    ' Open needs only a focused case; Print also needs a non-null ApprovedCount above zero.
    BtnOpenResults.Enabled = ready AndAlso focused IsNot Nothing
    BtnPrintResult.Enabled = ready AndAlso focused IsNot Nothing AndAlso
        Not focused.IsNull("ApprovedCount") AndAlso
        Convert.ToInt32(focused("ApprovedCount"), System.Globalization.CultureInfo.InvariantCulture) > 0
End Sub

Private Sub DisplayCaseState(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles CasesView.CustomColumnDisplayText
    If e.Column Is ColCaseState Then
        ' Only Approved and InProgress get Arabic text; any other state is shown as stored.
        Select Case Convert.ToString(e.Value, System.Globalization.CultureInfo.InvariantCulture)
            Case "Approved" : e.DisplayText = "مصادق"
            Case "InProgress" : e.DisplayText = "تحت الإجراء"
        End Select
    End If
End Sub

''' <summary>
''' Loads the service context for a case row and rejects it unless its department, lab flag, patient
''' number and request id all match the row and this window.
''' </summary>
Private Function CaseContext(ByVal row As DataRow) As MedicalServiceContext
    If row Is Nothing OrElse row.IsNull("AnchorServiceID") Then
        Throw New InvalidOperationException("حدد حالة من القائمة أولًا.")
    End If
    Dim context As MedicalServiceContext = MedicalServiceExecutionService.LoadContext(
        ConnectionString, CType(row("AnchorServiceID"), Guid), CurrentUser)
    If context.EiadaNo <> EiadaNo OrElse Not context.IsLab OrElse
       context.SickNo <> Convert.ToInt64(row("SickNo"), System.Globalization.CultureInfo.InvariantCulture) OrElse
       context.FatoraID <> Convert.ToInt64(row("RequestID"), System.Globalization.CultureInfo.InvariantCulture) Then
        Throw New UnauthorizedAccessException("الحالة لا تطابق القسم المختار.")
    End If
    Return context
End Function

Private Sub OpenResultsClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOpenResults.Click
    Dim focused As DataRow = FocusedCase()
    If focused Is Nothing Then
        SilaLabChrome.SetGuidance(StatusLabel, "حدد حالة من القائمة أولًا.", LabGuidanceKind.Warning)
        Return
    End If
    Try
        Dim context As MedicalServiceContext = CaseContext(focused)
        Using editor As New FrmLabRequestEditor()
            editor.RequestContext = context
            editor.ShowDialog(Me)
        End Using
        ' Marked as changed after the editor closes whether or not anything was edited, and the
        ' list is reloaded so it shows any changes.
        hasChanges = True
        LoadCases()
    Catch ex As Exception
        FrmVelratoErrorDetails.ShowFailureWithSeverity(
            "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.",
            ex, "FrmLabExternalRequest.OpenResultsClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
    End Try
End Sub

Private Sub CasesDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles CasesView.DoubleClick
    ' Double-click follows the same enable rule as the Open button.
    If FocusedCase() IsNot Nothing AndAlso BtnOpenResults.Enabled Then OpenResultsClicked(BtnOpenResults, EventArgs.Empty)
End Sub

Private Sub CasesKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles CasesView.KeyDown
    ' Only plain Enter opens the case; the key is marked handled so the grid does not also act on
    ' it.
    If e.KeyCode = Keys.Enter AndAlso e.Modifiers = Keys.None AndAlso
       FocusedCase() IsNot Nothing AndAlso BtnOpenResults.Enabled Then
        e.Handled = True
        OpenResultsClicked(BtnOpenResults, EventArgs.Empty)
    End If
End Sub

Private Sub PrintResultClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPrintResult.Click
    Dim focused As DataRow = FocusedCase()
    If focused Is Nothing Then
        SilaLabChrome.SetGuidance(StatusLabel, "حدد حالة من القائمة أولًا.", LabGuidanceKind.Warning)
        Return
    End If
    Try
        Dim context As MedicalServiceContext = CaseContext(focused)
        Dim reportId As Long = 0
        ' Uses the first service of the request that has a current report id above zero.
        For Each serviceContext As MedicalServiceContext In LabResultService.ReadRequestServices(context, CurrentUser)
            reportId = LabResultService.ReadCurrentReportId(serviceContext, CurrentUser)
            If reportId > 0 Then Exit For
        Next
        If reportId <= 0 Then
            SilaLabChrome.SetGuidance(StatusLabel, "لا توجد نتيجة محفوظة لهذه الحالة بعد.", LabGuidanceKind.Warning)
            Return
        End If
        LabResultPrinting.PreviewGrouped(ConnectionString, reportId, CurrentUser, Me)
    Catch ex As Exception
        FrmVelratoErrorDetails.ShowFailureWithSeverity(
            "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.",
            ex, "FrmLabExternalRequest.PrintResultClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
    End Try
End Sub

Private Sub RefreshClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnRefresh.Click
    LoadCases()
End Sub

Private Function HasUnsavedEntry() As Boolean
    ' Unsaved means the case has a name or at least one test and has not been registered; a saved
    ' case with its fields still shown does not count.
    Return pendingSavedId = 0 AndAlso (CaseEditor.Text.Trim().Length > 0 OrElse chosen.Rows.Count > 0)
End Function

#End Region

#Region "Closing"

Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
    ' Esc closes only when VelratoEscClose.ShouldClose allows it; in either branch the key is
    ' consumed.
    If keyData = Keys.Escape AndAlso VelratoEscClose.ShouldClose(Me) Then
        ' Esc closes the window, but an unsaved entry asks for one more Esc before it is
        ' thrown away. A saved case never asks; the choice re-arms on any edit.
        If NewCasePanel.Visible AndAlso HasUnsavedEntry() AndAlso Not escapeArmed Then
            escapeArmed = True
            SilaLabChrome.SetGuidance(StatusLabel, "في النموذج حالة لم تُحفظ. اضغط Esc مرة أخرى للإغلاق دون حفظها.", LabGuidanceKind.Warning)
        Else
            Close()
        End If
        Return True
    ElseIf keyData = Keys.F5 AndAlso CasesPanel.Visible Then
        LoadCases()
        Return True
    End If
    Return MyBase.ProcessCmdKey(msg, keyData)
End Function

Private Sub LabToLabClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    SearchTimer.Stop()
    ' Any registration or opened case makes the close report OK, even when the window is closed
    ' with Esc.
    If hasChanges Then DialogResult = DialogResult.OK
End Sub

#End Region

''' <summary>
''' Applies the shared look to a view switch button; GroupIndex 1 with AllowAllUnchecked False keeps
''' exactly one button of the group checked.
''' </summary>
Private Shared Sub ConfigureViewButton(ByVal button As DevExpress.XtraEditors.CheckButton, ByVal name As String, ByVal caption As String, ByVal hint As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
    button.Name = name
    button.Text = caption
    button.AccessibleName = caption
    button.ToolTip = hint
    button.GroupIndex = 1
    button.AllowAllUnchecked = False
    button.Size = New System.Drawing.Size(150, 32)
    button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
    button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
    button.Appearance.Options.UseFont = True
    button.ImageOptions.SvgImage = SilaLabChrome.LoadSvg(resources, iconKey)
    button.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    button.ImageOptions.Location = CType(3, DevExpress.XtraEditors.ImageLocation)
    button.TabStop = False
End Sub

End Class
