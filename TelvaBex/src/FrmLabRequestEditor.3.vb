' Implements the grouped-result grid, the test list's approval column, and reordering of a
' request's tests, all driven by grid events. The test list is bound to a List(Of ServiceChoice),
' and the grouped grid is bound to DataRows keyed by MedicalServiceID and FieldKey; several
' handlers search one to focus the matching row in the other. Shared flags decide which handlers
' run. The changing flag is raised while code moves list focus, so SelectionChanged ignores it.
' The groupedBinding flag mutes grouped events while rows load, and groupedMode picks the grouped
' path over the single-editor path. Drafts are stashed in pending before any reload, and approval
' changes flow through RefreshApproval, which rebuilds grouped rows and button states.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Partial Public Class FrmLabRequestEditor
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Grouped request view"

    ''' <summary> Shows each test group header as the test name and its state </summary>
    Private Sub GroupedGroupText(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) _
        Handles GroupedView.CustomColumnDisplayText
        ' Leaves the grid's default text when no entry set is loaded, for any column other than
        ' test order, or for null and DBNull values. A group value of 3 is converted invariantly
        ' and matched to the entry whose TestOrder is 3.
        If entrySet Is Nothing OrElse Not e.Column Is GColTestOrder OrElse e.Value Is Nothing OrElse IsDBNull(e.Value) Then Return
        Dim letter As Integer = Convert.ToInt32(e.Value, Globalization.CultureInfo.InvariantCulture)
        Dim entry As LabRequestTestEntry = entrySet.Tests.FirstOrDefault(Function(t) t.TestOrder = letter)
        If entry Is Nothing Then Return
        Dim choice As ServiceChoice = Choices().FirstOrDefault(Function(c) c.Context.MedicalServiceID = entry.Context.MedicalServiceID)
        ' Editable entries, and entries with no matching service in the list, show the
        ' under-process caption. Only locked entries with a known service show that service's
        ' status text.
        Dim state As String = If(choice Is Nothing OrElse entry.Editable, UnderProcessCaption, choice.StatusText)
        e.DisplayText = entry.TestName & "   |   " & state
    End Sub

    ''' <summary> Marks the grouped set dirty when any grouped cell value changes </summary>
    Private Sub GroupedValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs) Handles GroupedView.CellValueChanged
        ' Rows filled by code while groupedBinding is set must not count as user edits.
        If groupedBinding Then Return
        groupedDirty = True
    End Sub

    ''' <summary> Focus moving between grouped lines shows the new test's previous results </summary>
    Private Sub GroupedFocusChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GroupedView.FocusedRowChanged
        ' Focus changes caused by binding, or raised while the grouped layout is not active, are
        ' ignored.
        If groupedBinding OrElse Not groupedMode Then Return
        Dim focused As LabRequestTestEntry = FocusedGroupedTest()
        ' Runs before the same-service check, so the correct button stays current even when focus
        ' only moves between lines of one test.
        UpdateGroupedCorrectButton()
        ' Moving between lines of the same test keeps the previous-results panel as it is,
        ' avoiding a reload.
        If focused Is Nothing OrElse focused.Context.MedicalServiceID = previousServiceId Then Return
        previousServiceId = focused.Context.MedicalServiceID
        ' Keeps the test list on the same service. SyncTestListSelection raises changing, so
        ' SelectionChanged does not bounce focus back here.
        SyncTestListSelection(focused.Context.MedicalServiceID)
        Try
            Dim previous As DataTable = Nothing
            ' Previous results are read once per service and reused from previousCache. A failed
            ' read caches nothing, and previousServiceId is already updated, so the read is
            ' retried only after focus visits another service and returns.
            If Not previousCache.TryGetValue(previousServiceId, previous) Then
                previous = LabResultService.ReadPreviousResults(focused.Context, CurrentUser, 5)
                previousCache(previousServiceId) = previous
            End If
            GroupedPreviousGrid.DataSource = previous

            ' Rows are counted per distinct ReportID, so several lines from one report count once.
            ' For example, rows with ReportIDs 10, 10 and 12 give 2.
            Dim reportsCount As Integer = previous.AsEnumerable() _
                                           .Select(Function(row) Convert.ToInt64(row("ReportID"), Globalization.CultureInfo.InvariantCulture)) _
                                           .Distinct() _
                                           .Count()
            GroupedPrevious.Text = "التحاليل السابقة للمريض (" & reportsCount.ToString(Globalization.CultureInfo.CurrentCulture) & ")"
            ' The caption is set even for an empty table, but the panel is shown only when rows
            ' exist.
            GroupedPrevious.Visible = previous.Rows.Count > 0
        Catch
            ' Any failure in reading or counting hides the panel instead of reporting an error.
            GroupedPreviousGrid.DataSource = Nothing
            GroupedPrevious.Visible = False
        End Try
    End Sub

    Private Sub UpdateGroupedCorrectButton()
        If Not groupedMode Then Return
        Dim focused As LabRequestTestEntry = FocusedGroupedTest()
        ' Correction is offered only for a test that already has a saved report and is no longer
        ' editable.
        BtnCorrect.Enabled = focused IsNot Nothing AndAlso focused.ReportId > 0 AndAlso Not focused.Editable
    End Sub

    Private Sub SyncTestListSelection(ByVal serviceId As Guid)
        ' Raising changing makes SelectionChanged skip the focus set below. Finally clears the
        ' flag even on the early Return.
        changing = True
        Try
            ' Searches the list's data rows linearly. If no service matches, list focus stays
            ' where it was.
            For i As Integer = 0 To TestView.DataRowCount - 1
                Dim choice As ServiceChoice = TryCast(TestView.GetRow(i), ServiceChoice)
                If choice IsNot Nothing AndAlso choice.Context.MedicalServiceID = serviceId Then
                    TestView.FocusedRowHandle = i
                    Return
                End If
            Next
        Finally
            changing = False
        End Try
    End Sub

    ''' <summary> Focuses the grouped test (and its result cell) whose result we want to edit </summary>
    Private Function FocusGroupedTest(ByVal serviceId As Guid) As Boolean
        ' Returns False when nothing is loaded or no visible line belongs to the service. The
        ' first visible non-group line of that service wins.
        If entrySet Is Nothing Then Return False
        For i As Integer = 0 To GroupedView.RowCount - 1
            Dim rowHandle As Integer = GroupedView.GetVisibleRowHandle(i)
            If GroupedView.IsGroupRow(rowHandle) Then Continue For
            Dim row As DataRow = GroupedView.GetDataRow(rowHandle)
            If row IsNot Nothing AndAlso CType(row("MedicalServiceID"), Guid) = serviceId Then
                GroupedView.FocusedRowHandle = rowHandle
                ' Focus lands on the result column, so the user can type the result straight away.
                GroupedView.FocusedColumn = GColResult
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary> Stashes the active editor's draft (or clears it) before switching the active service </summary>
    Private Sub CaptureActive()
        ' Only an editable active editor is captured. A read-only one leaves any earlier stash for
        ' its service untouched.
        If activeEditor IsNot Nothing AndAlso activeContext IsNot Nothing AndAlso activeEditor.RequestEditable Then
            Dim serviceId As Guid = activeContext.MedicalServiceID
            ' A draft with values replaces any earlier stash. An emptied editor removes the stash,
            ' so ApplyApprovalStates no longer flags that service as a local draft.
            If activeEditor.RequestHasValues Then
                pending(serviceId) = activeEditor.ExportRequestDraft()
            Else
                pending.Remove(serviceId)
            End If
        End If
    End Sub

    ''' <summary> Selecting a test shows that service and its revoke note </summary>
    Private Sub SelectionChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) _
        Handles TestView.FocusedRowChanged
        ' Focus moves made by code, which raise changing, must not reopen editors.
        If changing Then Return
        Try
            ' In grouped mode the list only steers the grouped grid. No draft is captured and no
            ' editor is opened.
            If groupedMode Then
                Dim grouped As ServiceChoice = TryCast(TestView.GetFocusedRow(), ServiceChoice)
                If grouped IsNot Nothing Then
                    FocusGroupedTest(grouped.Context.MedicalServiceID)
                    ShowRevokeNote(grouped)
                End If
                Return
            End If
            ' The outgoing editor's draft must be stashed before OpenSelected replaces the active
            ' editor; otherwise its values would be lost.
            CaptureActive()
            OpenSelected()
            ShowRevokeNote(TryCast(TestView.GetFocusedRow(), ServiceChoice))
        Catch ex As Exception
            SetStatus(ex.Message, True)
            ' On failure, focus returns to the previous row under the changing guard. This stops
            ' the handler from re-entering and keeps the list in step with the editor that is
            ' still open.
            changing = True
            Try
                TestView.FocusedRowHandle = e.PrevFocusedRowHandle
            Finally
                changing = False
            End Try
        End Try
    End Sub

    ''' <summary> Paints each test row with the color of its operational state </summary>
    Private Sub TestRowStyle(ByVal sender As Object, ByVal e As RowStyleEventArgs) _
        Handles TestView.RowStyle
        ' Group and other non-data rows keep the default style.
        If Not TestView.IsDataRow(e.RowHandle) Then Return
        Dim choice As ServiceChoice = TryCast(TestView.GetRow(e.RowHandle), ServiceChoice)
        If choice Is Nothing Then Return
        ' The row tint comes from the service's state through StateColor.
        Dim tint As Color = StateColor(choice.State)
        ' State tints blended with the theme's window color, stronger on a dark theme.
        SilaLabChrome.ApplyStateRowStyle(TestView, e,
            VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, tint,
                If(VelratoWorkspaceThemeHelper.IsDarkTheme, 0.35F, 0.18F)))
    End Sub

    ''' <summary> Maps an operational state to its theme status color </summary>
    Friend Shared Function StateColor(ByVal state As String) As Color
        ' Any state other than the two known values, including Nothing, maps to the danger color.
        Select Case state
            Case "Approved" : Return VelratoWorkspaceThemeHelper.SuccessColor
            Case "InProgress" : Return VelratoWorkspaceThemeHelper.PrimaryColor
            Case Else : Return VelratoWorkspaceThemeHelper.DangerColor
        End Select
    End Function

    ''' <summary> Reads the current services from the request grid's data source </summary>
    Private Function Choices() As List(Of ServiceChoice)
        ' If the grid is unbound or bound to another type, a new empty list is returned, so
        ' callers can enumerate without null checks.
        Return If(TryCast(TestList.DataSource, List(Of ServiceChoice)), New List(Of ServiceChoice))
    End Function

#End Region

#Region " Approval column behavior"

    ''' <summary> Loads the approval state of each service and flags unsaved local drafts </summary>
    Private Sub ApplyApprovalStates(ByVal list As IEnumerable(Of ServiceChoice))
        ' Stays Nothing if the read fails.
        Dim approvals As Dictionary(Of Guid, LabApprovalInfo) = Nothing
        Try
            approvals = LabResultService.ReadApprovalStates(RequestContext, CurrentUser)
        Catch ex As Exception
            ' Only the exception type is traced. Approvals stay Nothing, so every service keeps
            ' its last known approval.
            Trace.TraceWarning("Lab approval states: " & ex.GetType().Name)
            SetStatus("تعذرت قراءة حالات المصادقة: " & ex.Message, True)
        End Try
        For Each choice As ServiceChoice In list
            Dim approval As LabApprovalInfo = Nothing
            ' When the read failed, Approval is left as it was. LocalDraft is recomputed from
            ' pending in every case.
            If approvals IsNot Nothing Then
                ' A service missing from the dictionary gets a Nothing approval, which clears any
                ' stale value.
                approvals.TryGetValue(choice.Context.MedicalServiceID, approval)
                choice.Approval = approval
            End If
            choice.LocalDraft = pending.ContainsKey(choice.Context.MedicalServiceID)
        Next
    End Sub

    ''' <summary> Re-reads approval states and refreshes the test list, grouped rows and buttons </summary>
    Private Sub RefreshApproval()
        ' Grouped edits are captured before the approval refresh and the rows are rebuilt after
        ' it, so unsaved grouped values survive the reload.
        Dim reloadGrouped As Boolean = groupedMode AndAlso entrySet IsNot Nothing
        If reloadGrouped Then
            CaptureGroupedRows()
        End If
        ApplyApprovalStates(Choices())
        ' Repaints the list so row colors reflect the new approval states.
        TestView.RefreshData()
        If reloadGrouped Then
            LoadGroupedRows()
        End If
        UpdateApprovalButtons()
    End Sub

    ''' <summary> Enables print and approve-all and switches approve-all to revoke-all when everything is approved </summary>
    Private Sub UpdateApprovalButtons()
        Dim list As List(Of ServiceChoice) = Choices()
        ' Print becomes available as soon as one service is approved.
        BtnPrint.Enabled = list.Any(Function(choice) choice.Approved)
        Dim reported As List(Of ServiceChoice) = list.Where(Function(choice) choice.HasReport).ToList()
        ' Revoke-all mode needs at least one reported service, with every reported service
        ' approved; services without a report are ignored. With three reported and all approved,
        ' the mode is revoke; with two of three approved, it is approve. With none reported, the
        ' mode is approve and the button is disabled.
        revokeAllMode = reported.Count > 0 AndAlso reported.All(Function(choice) choice.Approved)
        BtnApproveAll.Enabled = revokeAllMode OrElse reported.Any(Function(choice) Not choice.Approved)
        Dim caption As String = If(revokeAllMode, "إلغاء مصادقة الكل", "مصادقة الكل")
        ' Width scales with the button's height relative to 41 and never shrinks below the base. A
        ' height of 82 gives factor 2 and a revoke-mode width of 320; a height of 30 gives factor
        ' 1 and a width of 120.
        Dim sizeFactor As Double = Math.Max(1.0R, BtnApproveAll.Height / 41.0R)
        BtnApproveAll.AccessibleName = caption
        BtnApproveAll.Text = caption
        BtnApproveAll.Width = CInt(If(revokeAllMode, 160, 120) * sizeFactor)
        BtnApproveAll.ToolTip = If(revokeAllMode,
            "إلغاء مصادقة كل تحاليل الطلب؛ لن تُطبع حتى تُصادق من جديد",
            "مصادقة كل تحاليل الطلب المحفوظة باسمك؛ الطباعة للمصادق فقط")
        BtnApproveAll.ImageOptions.SvgImage = SilaLabChrome.LoadSvg(ViewModeIcons, If(revokeAllMode, "RevokeAllSvg", "ApproveAllSvg"))
    End Sub

    ''' <summary> Shows why a test's approval was revoked, if it was </summary>
    Private Sub ShowRevokeNote(ByVal choice As ServiceChoice)
        ' The status label changes only for a service with a non-empty revoke note; otherwise the
        ' current text stays.
        If choice IsNot Nothing AndAlso choice.RevokeNote.Length <> 0 Then
            SilaLabChrome.SetGuidance(StatusLabel, "«" & choice.DisplayName & "»: " & choice.RevokeNote, LabGuidanceKind.Warning)
        End If
    End Sub

    ''' <summary> F5 refreshes the request when the refresh button is available </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' F5 is consumed only when refresh is both enabled and visible. Every other key goes to
        ' the base processing.
        If keyData = Keys.F5 AndAlso BtnRefresh.Enabled AndAlso BtnRefresh.Visible Then
            BtnRefresh.PerformClick()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary> Hint shown after the request's results were saved </summary>
    Private Function SavedRequestHint() As String
        ' The hint asks for approval while any reported service is still unapproved; otherwise it
        ' gives the plain saved hint.
        If Choices().Any(Function(choice) choice.HasReport AndAlso Not choice.Approved) Then
            Return "نتائج الطلب محفوظة؛ صادق عليها («مصادقة» أمام التحليل أو «مصادقة الكل») ثم اطبع. للتعديل اكتب فوق النتيجة ثم احفظ."
        End If
        Return "نتائج الطلب محفوظة. للتعديل اكتب فوق النتيجة ثم «حفظ وطباعة»."
    End Function

#End Region

#Region " Grouped approval and request-completion logic"

    ''' <summary> Approves or revokes a single result line and returns the status message </summary>
    Friend Shared Function ToggleLineApproval(ByVal owner As IWin32Window, ByVal anchor As MedicalServiceContext, ByVal reportId As Long,
                                              ByVal fieldKey As String, ByVal label As String, ByVal approved As Boolean, ByVal user As Long) As String
        ' The approved argument is the line's current state: True revokes with an empty reason,
        ' False approves.
        If approved Then
            LabResultService.RevokeLine(anchor, reportId, fieldKey, "", user)
            Return "أُلغيت مصادقة «" & label & "»؛ لن يُطبع حتى يُصادق من جديد، ومصادقة التحليل كله أُلغيت معه."
        End If
        ' Approves through the multi-line call, using a one-element key array.
        LabResultService.ApproveLines(anchor, reportId, New String() {fieldKey}, user)
        Return "صودق على «" & label & "» باسمك؛ يُطبع هذا السطر الآن."
    End Function

    ''' <summary> Clicking the approval cell of a grouped line toggles that line's approval </summary>
    Private Sub GroupedLineClick(ByVal sender As Object, ByVal e As RowCellClickEventArgs) Handles GroupedView.RowCellClick
        ' Only the approval cell of a data line reacts. Lines whose LineApproved is DBNull have no
        ' approvable state and fall through to normal grid handling.
        If e.Column IsNot GColApprove OrElse e.RowHandle < 0 OrElse GroupedView.IsGroupRow(e.RowHandle) Then Return
        Dim row As DataRow = GroupedView.GetDataRow(e.RowHandle)
        If row Is Nothing OrElse row.IsNull("LineApproved") Then Return
        ' The click is marked handled before the service call, so it is consumed even if approval
        ' fails.
        e.Handled = True
        Try
            Dim serviceId As Guid = CType(row("MedicalServiceID"), Guid)
            Dim fieldKey As String = Convert.ToString(row("FieldKey"), Globalization.CultureInfo.InvariantCulture)
            Dim message As String = ToggleLineApproval(Me, RequestContext,
                Convert.ToInt64(row("LineReportID"), Globalization.CultureInfo.InvariantCulture), fieldKey,
                Convert.ToString(row("FieldLabel"), Globalization.CultureInfo.CurrentCulture),
                CBool(row("LineApproved")), CurrentUser)
            If message.Length = 0 Then Return
            ' Approval is reloaded and the line refocused before the archive check.
            ' ArchiveIfComplete returns a note, possibly empty, and sets archiveFailed, which
            ' decides whether the status shows as an error.
            ReloadGroupedLines(serviceId, fieldKey)
            Dim archiveNote As String = ArchiveIfComplete()
            SetStatus(message & If(archiveNote.Length > 0, " " & archiveNote, ""), archiveFailed)
        Catch ex As Exception
            SetStatus("تعذرت مصادقة السطر: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary> Refreshes approval states and refocuses the approval cell of the given line </summary>
    Private Sub ReloadGroupedLines(ByVal serviceId As Guid, ByVal fieldKey As String)
        ' RefreshApproval rebuilds the grouped rows, so row handles change. The line is found
        ' again by service id and an ordinal FieldKey match.
        RefreshApproval()
        For i As Integer = 0 To GroupedView.RowCount - 1
            Dim rowHandle As Integer = GroupedView.GetVisibleRowHandle(i)
            If GroupedView.IsGroupRow(rowHandle) Then Continue For
            Dim row As DataRow = GroupedView.GetDataRow(rowHandle)
            If row IsNot Nothing AndAlso CType(row("MedicalServiceID"), Guid) = serviceId AndAlso
                String.Equals(Convert.ToString(row("FieldKey"), Globalization.CultureInfo.InvariantCulture), fieldKey, StringComparison.Ordinal) Then
                GroupedView.FocusedRowHandle = rowHandle
                GroupedView.FocusedColumn = GColApprove
                Return
            End If
        Next
    End Sub

    ''' <summary> Tints grouped lines by their line approval state </summary>
    Private Sub GroupedLineStyle(ByVal sender As Object, ByVal e As RowStyleEventArgs) Handles GroupedView.RowStyle
        ' Negative handles and group rows keep the default style.
        If e.RowHandle < 0 OrElse GroupedView.IsGroupRow(e.RowHandle) Then Return
        Dim row As DataRow = GroupedView.GetDataRow(e.RowHandle)
        If row Is Nothing Then Return
        ' Lines with no approval state pass Color.Empty instead of a state tint.
        Dim lineTint As Color = Color.Empty
        If Not row.IsNull("LineApproved") Then
            ' Approved lines use the success color and unapproved lines the primary color. They
            ' are blended more lightly than test-list rows (0.25/0.1 against 0.35/0.18).
            Dim stateTint As Color = StateColor(If(CBool(row("LineApproved")), "Approved", "InProgress"))
            lineTint = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, stateTint,
                If(VelratoWorkspaceThemeHelper.IsDarkTheme, 0.25F, 0.1F))
        End If
        SilaLabChrome.ApplyStateRowStyle(GroupedView, e, lineTint)
    End Sub

#End Region

#Region " Letter reorder (drag / Ctrl+arrows) and command keys"

    ''' <summary> Clicking the approval column toggles the test's approval </summary>
    Private Sub TestCellClick(ByVal sender As Object, ByVal e As RowCellClickEventArgs) Handles TestView.RowCellClick
        ' Only the approval column of a data row toggles approval. The click is consumed before
        ' toggling.
        If e.Column IsNot TestApproveColumn OrElse Not TestView.IsDataRow(e.RowHandle) Then Return
        Dim choice As ServiceChoice = TryCast(TestView.GetRow(e.RowHandle), ServiceChoice)
        If choice Is Nothing Then Return
        e.Handled = True
        ToggleApprovalClicked(choice)
    End Sub

    ''' <summary> Ctrl+Up/Down moves the focused test; Space toggles its approval </summary>
    Private Sub TestKey(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TestView.KeyDown
        ' Ctrl+Up swaps with the row above and Ctrl+Down with the row below. The key is consumed
        ' even when either row is not a ServiceChoice, in which case nothing moves.
        If e.Control AndAlso (e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down) Then
            Dim source As ServiceChoice = TryCast(TestView.GetFocusedRow(), ServiceChoice)
            Dim target As ServiceChoice = TryCast(TestView.GetRow(TestView.FocusedRowHandle + If(e.KeyCode = Keys.Up, -1, 1)), ServiceChoice)
            e.Handled = True
            If source Is Nothing OrElse target Is Nothing Then Return
            ReorderTests(source.Context.MedicalServiceID, target.Context.MedicalServiceID)
            Return
        End If
        ' Space toggles approval only with no modifiers, and is consumed only when a test is
        ' focused.
        If e.KeyCode = Keys.Space AndAlso e.Modifiers = Keys.None Then
            Dim focused As ServiceChoice = TryCast(TestView.GetFocusedRow(), ServiceChoice)
            If focused IsNot Nothing Then
                e.Handled = True
                ToggleApprovalClicked(focused)
            End If
        End If
    End Sub

    ''' <summary> Moves a test to the position of another test and saves the new order </summary>
    Friend Sub ReorderTests(ByVal sourceId As Guid, ByVal targetId As Guid)
        ' Nothing is loaded yet, so there is nothing to reorder.
        If contexts Is Nothing Then Return
        ' A drop on itself gives an informational status instead of failing silently.
        If sourceId = targetId Then
            SetStatus("أُفلت التحليل على نفسه؛ لم يتغير الترتيب.", False)
            Return
        End If
        Try
            Dim source As MedicalServiceContext = contexts.FirstOrDefault(Function(c) c.MedicalServiceID = sourceId)
            Dim target As MedicalServiceContext = contexts.FirstOrDefault(Function(c) c.MedicalServiceID = targetId)
            ' Unknown ids, or two services sharing one ItemID, leave the order unchanged.
            If source Is Nothing OrElse target Is Nothing OrElse source.ItemID = target.ItemID Then Return
            ' Pending edits are captured first, because LoadServices rebuilds the list and
            ' editors.
            If groupedMode Then
                CaptureGroupedRows()
            Else
                CaptureActive()
            End If
            ' Builds the new ItemID order from the current context order and saves it before
            ' reloading. A save failure reaches the Catch before anything is reloaded.
            Dim order As List(Of Long) = LabServiceOrderService.Reorder(contexts.Select(Function(context) context.ItemID).ToList(), source.ItemID, target.ItemID)
            LabServiceOrderService.SaveOrder(RequestContext.ConnectionString, order, CurrentUser, RequestContext.EiadaNo)
            ' CaptureActive needs activeContext, so clearing it stops any capture into the old
            ' service until a new editor opens.
            activeContext = Nothing
            LoadServices(sourceId)
            SetStatus("حُفظ ترتيب التحاليل ويُطبَّق على كل الطلبات والطباعة.", False)
        Catch ex As Exception
            SetStatus("تعذر ترتيب التحاليل: " & ex.Message, True)
        End Try
    End Sub

#End Region

#Region " Drag-reorder of tests (FC-016)"

    ''' <summary> Remembers the test under the mouse as a possible drag source </summary>
    Private Sub TestMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TestView.MouseDown
        ' Reset on every press, so a stale drag source never survives a click.
        testDragId = Guid.Empty
        If e.Button <> MouseButtons.Left Then Return
        Dim hit As GridHitInfo = TestView.CalcHitInfo(e.Location)
        ' Presses on the approval column are excluded, so they toggle approval instead of starting
        ' a drag.
        If Not hit.InRow OrElse hit.RowHandle < 0 OrElse hit.Column Is TestApproveColumn Then Return
        Dim choice As ServiceChoice = TryCast(TestView.GetRow(hit.RowHandle), ServiceChoice)
        If choice Is Nothing Then Return
        testDragId = choice.Context.MedicalServiceID
        testDragStart = e.Location
    End Sub

    ''' <summary> Starts the drag once the mouse has moved beyond the system drag size </summary>
    Private Sub TestMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TestView.MouseMove
        If testDragId = Guid.Empty OrElse e.Button <> MouseButtons.Left Then Return
        ' The drag starts once movement exceeds the system drag size on either axis. With a 4×4
        ' size, a 5-pixel horizontal move starts it.
        If Math.Abs(e.X - testDragStart.X) > SystemInformation.DragSize.Width OrElse
            Math.Abs(e.Y - testDragStart.Y) > SystemInformation.DragSize.Height Then
            Dim draggedId As Guid = testDragId
            ' Cleared before the blocking DoDragDrop, so moves that follow cannot start a second
            ' drag.
            testDragId = Guid.Empty
            ' The payload is the service id as text, under a custom format name that TestDragOver
            ' and TestDragDrop both check.
            TestList.DoDragDrop(New DataObject("VelratoLabTestRow", draggedId.ToString()), DragDropEffects.Move)
        End If
    End Sub

    Private Sub TestDragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles TestList.DragOver
        ' Only data in the test-row format shows the move cursor.
        e.Effect = If(e.Data.GetDataPresent("VelratoLabTestRow"), DragDropEffects.Move, DragDropEffects.None)
    End Sub

    ''' <summary> Dropping a test on another test moves it to that position </summary>
    Private Sub TestDragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles TestList.DragDrop
        Dim sourceId As Guid
        ' A drop without that format, or with text that is not a Guid, is ignored.
        If Not e.Data.GetDataPresent("VelratoLabTestRow") OrElse
            Not Guid.TryParse(Convert.ToString(e.Data.GetData("VelratoLabTestRow"), Globalization.CultureInfo.InvariantCulture), sourceId) Then Return
        ' Drag coordinates are screen points, so they are converted to grid client coordinates for
        ' the hit test.
        Dim hit As GridHitInfo = TestView.CalcHitInfo(TestList.PointToClient(New Point(e.X, e.Y)))
        If Not hit.InRow OrElse hit.RowHandle < 0 Then Return
        Dim target As ServiceChoice = TryCast(TestView.GetRow(hit.RowHandle), ServiceChoice)
        ' Drops outside a data row do nothing. ReorderTests handles a drop on the source itself.
        If target IsNot Nothing Then
            ReorderTests(sourceId, target.Context.MedicalServiceID)
        End If
    End Sub

#End Region

End Class
