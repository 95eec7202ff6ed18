' Binds the sync-center grids and the worker card from data tables, and keeps the command buttons
' in step with the current tab, the focused row and the selection. Grids are refreshed through
' BindGrid, which brings back the focused record by a key column and restores the scroll position.
' BindAwaiting also restores the multi-row selection by RequestID and writes the stored batch
' reasons back. Tab, focus and selection events all go to UpdateCommands, which sets enablement
' from the focused row and then calls UpdateDevicesRail and UpdateApproveRail for per-tab
' visibility. The approve buttons collect rows that pass CanApproveOf and pass them to RunBatch,
' guarded by the shared _batchRunning flag.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports TelvaBex.SilaWebSyncCenterService

Partial Public Class FrmSilaSyncCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ' كل بيانات الصفحة — بطاقة + أجهزة + فروع + توزيع — في لقطة واحدة لكل شركة
    ' مديرو سيلا ويب فقط يُدير الطلبات برغم انفتاح الشاشة لجميع المستخدمين بصلاحية الامتياز
    ' أثناء بناء مرشّح المستخدمين لا تُطلق التعديلات سحب البيانات
    ' الرقم الداخلي لكل مستخدم في المرشّح (أول الصف «كل المستخدمين» = -1)
    ' هل فُتحت نافذة مُباشرةً من إشعار أُوجِد طلبه خارج الفترة الافتراضية
    ' اعتماد المعلّق دُفعةً واحدة: اللوحة الواحدة تقبل قراءةً واحدة في كل مرة،
    ' فالدُفعة الثانية أثناء جريان الأولى تُتجاهل لا تتداخل
    ' سببُ إعادة كل دُفعة يُقال لوحة البيانات من إعادةٍ إلى أخرى

    Friend Sub BindBranches(table As DataTable)
        ' A null table is swapped for SilaBranchStatus.EmptyTable(), so BindGrid and the view
        ' never receive a null source.
        BindGrid(BranchesGrid, BranchesView, If(table, SilaBranchStatus.EmptyTable()))
    End Sub

    '===============================================================================
    '=== لون عمود التوزيع: مسافة معروفة باللون فحسب، النص والتلميح من رسول النواة ===
    '===============================================================================
    Private Sub BranchesView_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) _
        Handles BranchesView.RowCellStyle
        ' Only the reconcile column is styled; every other cell keeps the view's default
        ' appearance.
        If Not ReferenceEquals(e.Column, ColBrReconcile) Then Return
        ' Convert.ToString turns a null or DBNull cell into an empty string, so StartsWith below
        ' cannot throw and just fails to match.
        Dim text = Convert.ToString(BranchesView.GetRowCellValue(e.RowHandle, "ReconcileText"))
        ' The highlight depends on the leading words of text produced elsewhere; the ordinal
        ' comparison matches them character for character, so any change to that wording at the
        ' source stops the highlight without an error.
        If text.StartsWith("فرق", StringComparison.Ordinal) _
           OrElse text.StartsWith("لم تُفحص منذ", StringComparison.Ordinal) Then
            e.Appearance.ForeColor = Color.FromArgb(180, 83, 9)
            e.Appearance.FontStyleDelta = FontStyle.Bold
        End If
    End Sub

    Private Sub BranchTips_GetActiveObjectInfo(sender As Object, e As ToolTipControllerGetActiveObjectInfoEventArgs) _
        Handles BranchTips.GetActiveObjectInfo
        ' Any control other than the branches grid gets no tooltip from this handler.
        If Not ReferenceEquals(e.SelectedControl, BranchesGrid) Then Return
        Dim hit = BranchesView.CalcHitInfo(e.ControlMousePosition)
        ' Tooltips appear only over data cells of the reconcile column; headers, indicators and
        ' empty space return without setting Info.
        If Not hit.InRowCell OrElse hit.Column Is Nothing OrElse Not ReferenceEquals(hit.Column, ColBrReconcile) Then Return
        ' السبب المفصّل من الرسول، وإسناده للعمود فحسب
        Dim tip = Convert.ToString(BranchesView.GetRowCellValue(hit.RowHandle, "ReconcileTip"))
        If Not String.IsNullOrWhiteSpace(tip) Then
            ' The object key joins the row handle and column index, e.g. row 3 and column 5 give
            ' "3|5". Moving to another row therefore counts as a new object, and the tooltip text
            ' is refreshed instead of reused.
            e.Info = New ToolTipControlInfo(
                hit.RowHandle.ToString() & "|" & hit.Column.AbsoluteIndex.ToString(),
                tip)
        End If
    End Sub

    '=============================================
    '=== تعبئة مرشّح المستخدمين
    '=============================================
    Private Sub BindUsers(users As DataTable)
        ' A null table leaves the list and selection untouched. The unchanged-content check
        ' compares the new UserNo sequence, in order, with _userKeys minus its leading -1 entry.
        If users Is Nothing Then Return
        ' لا حاجة لإعادة البناء إن لم يتغيّر المحتوى
        If users.Rows.Cast(Of DataRow)().Select(
                       Function(r) Convert.ToInt64(r("UserNo"))).ToList().SequenceEqual(_userKeys.Skip(1)) Then Return
        ' Captures the user number chosen now. Index 0 (all users) and an out-of-range index both
        ' give -1, which maps back to index 0 after the rebuild.
        Dim current = If(UserFilter.SelectedIndex > 0 AndAlso UserFilter.SelectedIndex < _userKeys.Count _
                         , _userKeys(UserFilter.SelectedIndex), -1L)
        ' While _bindingFilters is raised, the change events fired by Clear and SelectedIndex
        ' below do not reload data. Finally lowers it even if a row conversion throws.
        _bindingFilters = True
        Try
            ' BeginUpdate batches the item changes so the combo redraws once at EndUpdate.
            UserFilter.Properties.Items.BeginUpdate()
            UserFilter.Properties.Items.Clear()
            UserFilter.Properties.Items.Add("كل المستخدمين")
            ' _userKeys stays index-aligned with the combo items: position 0 holds -1 for all
            ' users, and position i holds the UserNo of item i.
            _userKeys.Clear()
            _userKeys.Add(-1L)
            For Each r As DataRow In users.Rows
                UserFilter.Properties.Items.Add(TextOf(r, "UserName"))
                _userKeys.Add(Convert.ToInt64(r("UserNo")))
            Next
            UserFilter.Properties.Items.EndUpdate()
            ' IndexOf returns -1 when the previous user is missing from the new list, and Math.Max
            ' turns that into 0. A removed user therefore resets the filter to all users instead
            ' of leaving nothing selected.
            UserFilter.SelectedIndex = Math.Max(0, _userKeys.IndexOf(current))
        Finally
            _bindingFilters = False
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds a grid, keeping the focused record by key and the top visible row. Tables with no
    ''' recognized key column are rebound without restoring focus.
    ''' </summary>
    Private Shared Sub BindGrid(grid As GridControl, view As GridView, table As DataTable)
        ' إن كان هناك صف ظاهر: نثبّت الصف المختار ومكانه معًا (تحديث صامت لا يقفز بالتمرير)
        Dim keyColumn = KeyColumnOf(table)
        Dim keepKey As Object = Nothing
        ' Negative handles are group or special rows with no data key, so focus is captured only
        ' from real data rows.
        If keyColumn <> "" AndAlso view.FocusedRowHandle >= 0 Then
            keepKey = view.GetRowCellValue(view.FocusedRowHandle, keyColumn)
        End If
        ' Read before the rebind so the old scroll position can be reapplied afterwards.
        Dim top = view.TopRowIndex
        view.BeginUpdate()
        Try
            ' Try/Finally makes sure EndUpdate runs even if the assignment throws, so the view is
            ' never left locked.
            grid.DataSource = table
        Finally
            view.EndUpdate()
        End Try
        ' A DBNull key cannot be located, so focus stays wherever the new binding placed it.
        If keepKey IsNot Nothing AndAlso Not IsDBNull(keepKey) Then
            Dim handle = view.LocateByValue(keyColumn, keepKey)
            If handle >= 0 Then
                view.FocusedRowHandle = handle
                ' The old top index is clamped to the new row count: top 40 with only 12 rows
                ' gives Min(40, 11) = 11. Scroll is restored only when the key was found.
                view.TopRowIndex = Math.Min(top, Math.Max(0, view.RowCount - 1))
            End If
        End If
    End Sub

    ' مفتاح الصف الثابت تحت المسميات الثلاثة: الطلبات، التسليمات المعلّقة، الأجهزة
    Private Shared Function KeyColumnOf(table As DataTable) As String
        ' Candidates are tried in order, so a table holding both RequestID and AuditID is keyed by
        ' RequestID. An empty result tells BindGrid to skip focus restoration.
        If table Is Nothing Then Return ""
        For Each candidate In {"RequestID", "AuditID", "DeviceCode"}
            If table.Columns.Contains(candidate) Then Return candidate
        Next
        Return ""
    End Function

    '===============================================================================
    '=== لوحة التسليمات المعلّقة: اختيارٌ يُحفظ عبر التحديث والاعتماد الواحد ===
    '===============================================================================
    Private Sub BindAwaiting(table As DataTable)
        ' الصفوف المختارة تُحفظ بمعرّفاتها: التحديث المُجدوَل والبثّ يُعيدان كتابة البيانات،
        ' وبدون هذا يضيع اختيار المستخدم لدفعته أثناء التحديث
        Dim selected As New List(Of Guid)
        ' The selection is read from the old data before BindGrid replaces the source, because row
        ' handles refer to the table being displayed.
        For Each handle As Integer In AwaitingView.GetSelectedRows()
            Dim id = RowId(AwaitingView.GetDataRow(handle))
            ' Rows without a RequestID give Guid.Empty and could never be matched again, so they
            ' are dropped.
            If id <> Guid.Empty Then selected.Add(id)
        Next
        BindGrid(AwaitingGrid, AwaitingView, table)
        ' A table without RequestID cannot be searched by key, so the previous multi-selection is
        ' simply not restored.
        If table IsNot Nothing AndAlso table.Columns.Contains("RequestID") Then
            For Each r As DataRow In table.Rows
                Dim id = RowId(r)
                If id <> Guid.Empty AndAlso selected.Contains(id) Then
                    Dim handle = AwaitingView.LocateByValue("RequestID", id)
                    ' Requests missing from the new data give a negative handle and are skipped;
                    ' SelectRow adds to the selection rather than replacing it.
                    If handle >= 0 Then AwaitingView.SelectRow(handle)
                End If
            Next
        End If
        ' The incoming table carries its own ReviewText, so stored reasons are written again on
        ' every bind to survive refreshes.
        MergeBatchReasons(table)
    End Sub

    ' سببُ إعادةٍ ماضية من الدُفعة الجارية يُكتب في عمود المراجعة
    Private Sub MergeBatchReasons(table As DataTable)
        If _batchReasons.Count = 0 OrElse table Is Nothing _
           OrElse Not table.Columns.Contains("RequestID") OrElse Not table.Columns.Contains("ReviewText") Then Return
        For Each r As DataRow In table.Rows
            Dim id = RowId(r)
            Dim reason As String = Nothing
            ' TryGetValue tests and fetches in one step; rows with no recorded reason keep the
            ' ReviewText they arrived with.
            If id = Guid.Empty OrElse Not _batchReasons.TryGetValue(id, reason) Then Continue For
            ' The write goes into the bound DataRow itself, so the grid shows the reason without
            ' another rebind.
            r("ReviewText") = reason
        Next
    End Sub

    '===============================================================================
    '=== بطاقة العامل ===
    '===============================================================================
    Private Sub BindWorker(worker As DataTable)
        ' Only the first row is read. A null or empty table fills every card field with a dash and
        ' exits.
        Dim row As DataRow = If(worker Is Nothing OrElse worker.Rows.Count = 0, Nothing, worker.Rows(0))
        If row Is Nothing Then
            For Each box In {WorkerMachineValue, WorkerKindValue, WorkerCycleValue, WorkerLeaseValue,
                             WorkerStateValue, WorkerBatchValue, WorkerPollValue, WorkerWakeValue,
                             WorkerPendingValue, WorkerFailedValue, WorkerAwaitingValue}
                box.Text = "—"
            Next
            Return
        End If
        ' الساعة الموحَّدة تأتي مع السطر نفسه، فالركود يُحسَب بساعة السيرفر لا ساعة العميل
        Dim nowUtc = If(IsDBNull(row("NowUtc")), DateTime.UtcNow, Convert.ToDateTime(row("NowUtc")))
        ' WorkerNumber yields 0 when the value is missing or null, which leaves the staleness
        ' threshold at its 60-second floor.
        Dim pollSeconds = WorkerNumber(worker, "WorkerPollSeconds")
        ' العامل يُعدّ متوقفًا إن مضى على آخر دورة أكثر من ثلاثة أضعاف فترة الاستعلام، وبحدّ أدنى 60 ثانية
        Dim lastCycle = UtcOf(row, "LastCycleUtc")
        ' For example, a 10-second poll gives Max(60, 30) = 60 and a 30-second poll gives 90. A
        ' last cycle 75 seconds old is stopped in the first case and running in the second. A null
        ' LastCycleUtc counts as stopped.
        Dim running = lastCycle.HasValue AndAlso (nowUtc - lastCycle.Value).TotalSeconds <= Math.Max(60, pollSeconds * 3)
        Dim machine = TextOf(row, "Machine")
        ' An empty Machine shows the never-run message in place of the running/stopped suffix.
        WorkerMachineValue.Text = If(machine = "", "لم يعمل العامل بعد على هذه الشركة",
            machine & If(running, " — يعمل", " — متوقف"))
        Dim kind = TextOf(row, "ProcessKind")
        ' Only the exact values service and desktop are mapped; any other ProcessKind shows a
        ' dash.
        WorkerKindValue.Text = If(kind = "service", "خدمات سيلا", If(kind = "desktop", "البرنامج المفتوح", "—"))
        WorkerCycleValue.Text = If(lastCycle Is Nothing, "—", lastCycle.Value.ToLocalTime().ToString("yyyy/MM/dd HH:mm:ss"))
        Dim [until] = UtcOf(row, "UntilUtc")
        ' The lease counts as held only while UntilUtc is later than the server clock; a past or
        ' null value reads as free.
        WorkerLeaseValue.Text = If([until] IsNot Nothing AndAlso [until].Value > nowUtc,
            "محجوز حتى " & [until].Value.ToLocalTime().ToString("HH:mm:ss"), "حر بين الدورات")
        Dim enabled = TextOf(row, "Enabled") = "True"
        Dim pausedCode = TextOf(row, "PausedCode")
        Dim lastState = TextOf(row, "LastState")
        ' Priority order: a disabled company first, then a pause code (with LastState appended
        ' when present), then LastState alone, then a dash.
        WorkerStateValue.Text = If(Not enabled, "سيلا ويب متوقف لهذه الشركة",
            If(pausedCode <> "", "موقوف: " & pausedCode & If(lastState = "", "", " — " & lastState),
               If(lastState = "", "—", lastState)))
        ' The batch size shown is the constant 20, not a value read from the row.
        WorkerBatchValue.Text = (20).ToString() & " طلبًا في الدورة"
        WorkerPollValue.Text = "كل " & pollSeconds.ToString() & " ثانية (والإيقاظ خلال ثانية)"
        Dim wake = UtcOf(row, "WakeRequestedUtc")
        WorkerWakeValue.Text = If(wake Is Nothing, "لا", "نعم، منذ " & wake.Value.ToLocalTime().ToString("HH:mm:ss"))
        ' The three counters show 0 when their column is absent or null.
        WorkerPendingValue.Text = WorkerNumber(worker, "PendingCount").ToString()
        WorkerFailedValue.Text = WorkerNumber(worker, "FailedToday").ToString()
        WorkerAwaitingValue.Text = WorkerNumber(worker, "AwaitingCount").ToString()
    End Sub

    ' التوقيت المخزَّن وقتٌ عالميّ (UTC)، فالمُعرِّف Kind=Utc يحصّل الفرق الصحيح
    Private Shared Function UtcOf(row As DataRow, column As String) As Date?
        ' A missing column and DBNull both give Nothing, which callers show as a dash or as not
        ' running.
        If Not row.Table.Columns.Contains(column) OrElse IsDBNull(row(column)) Then Return Nothing
        ' SpecifyKind only relabels the value and shifts no hours, so the stored clock reading is
        ' kept as is.
        Return DateTime.SpecifyKind(Convert.ToDateTime(row(column)), DateTimeKind.Utc)
    End Function

    Private Shared Function WorkerNumber(worker As DataTable, column As String) As Integer
        If worker Is Nothing OrElse worker.Rows.Count = 0 OrElse Not worker.Columns.Contains(column) _
           OrElse IsDBNull(worker.Rows(0)(column)) Then Return 0
        Return Convert.ToInt32(worker.Rows(0)(column))
    End Function

    ' فتح نافذة مُباشرةً من إشعار: يُختار الطلب في لوحة الطلبات إن وُجد،
    ' وإن لم يوجد تُفتح نافذة تفاصيله مباشرةً
    Private Sub ApplyPreselect()
        ' _preselectDone limits the jump to once, so later refreshes do not keep pulling the user
        ' back to that request.
        If _preselectDone OrElse PreselectRequestID = Guid.Empty Then Return
        _preselectDone = True
        Dim handle = RequestsView.LocateByValue("RequestID", PreselectRequestID)
        If handle >= 0 Then
            Pages.SelectedTabPage = RequestsTab
            RequestsView.FocusedRowHandle = handle
            RequestsView.MakeRowVisible(handle)
        Else
            ' BeginInvoke defers the details window until the current message has been handled, so
            ' it does not open in the middle of the refresh that called this.
            BeginInvoke(New Action(Sub() OpenDetails(PreselectRequestID, False)))
        End If
    End Sub

    '===============================================================================
    '=== أزرار الإدارة: تظهر للمستخدم الممتاز وتختفي كليًّا عن غيره ===
    '===============================================================================
    Private Sub ApplyManageVisibility(canManage As Boolean)
        ' Only visibility is set here. UpdateDevicesRail later recomputes visibility per tab for
        ' three of these buttons: Retry, Cancel and Resubmit.
        For Each button In {RunNowButton, RetryButton, CancelRequestButton, ResubmitButton}
            button.Visible = canManage
        Next
    End Sub
    '===============================================================================
    '=== تمكين الأزرار: تُبنى على حالة الصف المختار ===
    '===============================================================================
    Private Function FocusedRow() As DataRow
        Dim view = ActiveRequestView()
        If view Is Nothing OrElse view.FocusedRowHandle < 0 Then Return Nothing
        Return view.GetDataRow(view.FocusedRowHandle)
    End Function

    Private Function ActiveRequestView() As GridView
        ' Only the requests and awaiting tabs carry request rows; on other tabs FocusedRow gives
        ' Nothing and the row-bound buttons disable.
        If Pages.SelectedTabPage Is RequestsTab Then Return RequestsView
        If Pages.SelectedTabPage Is AwaitingTab Then Return AwaitingView
        Return Nothing
    End Function

    Private Shared Function RowId(row As DataRow) As Guid
        If row Is Nothing OrElse Not row.Table.Columns.Contains("RequestID") _
           OrElse IsDBNull(row("RequestID")) Then Return Guid.Empty
        ' The column is expected to hold a Guid; callers treat Guid.Empty as having no key.
        Return CType(row("RequestID"), Guid)
    End Function

    Friend Sub UpdateCommands()
        Dim row = FocusedRow()
        ' ready needs a loaded snapshot with an empty schema message and view rights; every button
        ' below stays disabled while it is false.
        Dim ready = _snapshot IsNot Nothing AndAlso _snapshot.SchemaMessage = "" AndAlso _snapshot.CanView
        Dim state = TextOf(row, "State")
        Dim kind = TextOf(row, "Kind")
        ' A request with any SupersededBy value is excluded from both retry and resubmit.
        Dim superseded = TextOf(row, "SupersededBy") <> ""
        Dim retryableKind = IsRetryableKind(kind)

        RunNowButton.Enabled = ready
        ' Retry covers failed requests whose kind and OfflineRef pass IsRetryableRequest. Resubmit
        ' also accepts cancelled requests, but checks the kind alone.
        RetryButton.Enabled = ready AndAlso row IsNot Nothing AndAlso state = "failed" AndAlso
                              Not superseded AndAlso IsRetryableRequest(kind, TextOf(row, "OfflineRef"))
        CancelRequestButton.Enabled = ready AndAlso row IsNot Nothing AndAlso state = "pending"
        ResubmitButton.Enabled = ready AndAlso row IsNot Nothing AndAlso
                                 (state = "failed" OrElse state = "cancelled") AndAlso Not superseded AndAlso
                                 retryableKind
        DetailsButton.Enabled = ready AndAlso row IsNot Nothing
        CopyButton.Enabled = ready AndAlso row IsNot Nothing
        OpenDocumentButton.Enabled = ready AndAlso row IsNot Nothing AndAlso
                                     DocumentTarget(row) IsNot Nothing
        ' CanCompareOf returns False for a null row, so no separate row check is needed;
        ' comparison also waits for any running batch.
        CompareDocButton.Enabled = ready AndAlso Not _batchRunning AndAlso CanCompareOf(row)
        ' The rails run last so they can set per-tab visibility after enablement has been decided.
        UpdateDevicesRail(ready)
        UpdateApproveRail(ready)
    End Sub

    '===============================================================================
    '=== شريط الاعتماد: تحديدٌ فردي واعتماد الظاهر جميعًا ===
    '===============================================================================
    Private Function AwaitingRows() As DataTable
        Return TryCast(AwaitingGrid.DataSource, DataTable)
    End Function

    Private Shared Function CanApproveOf(row As DataRow) As Boolean
        If row Is Nothing OrElse Not row.Table.Columns.Contains("CanApprove") _
           OrElse IsDBNull(row("CanApprove")) Then Return False
        Return Convert.ToBoolean(row("CanApprove"))
    End Function

    ' الصلاحية محسوبةٌ في السيرفر: «طلبات الفروع التي ترى مستندها»، فلا يظهر زرّ مقارنةٍ لن تنجح
    Private Shared Function CanCompareOf(row As DataRow) As Boolean
        ' Both must hold: the row passes IsBranchDocWaiting and carries a true CanBranchDoc. A
        ' null flag counts as false.
        If row Is Nothing OrElse Not IsBranchDocWaiting(row) Then Return False
        If Not row.Table.Columns.Contains("CanBranchDoc") _
           OrElse IsDBNull(row("CanBranchDoc")) Then Return False
        Return Convert.ToBoolean(row("CanBranchDoc"))
    End Function

    ' يظهر الزرّ إن كان هناك صفٌّ واحدٌ على الأقلّ من الظاهر يقبل المقارنة
    Private Function CanCompareAnything() As Boolean
        Dim table = AwaitingRows()
        Return table IsNot Nothing AndAlso table.Rows.Cast(Of DataRow)().Any(Function(r) CanCompareOf(r))
    End Function

    Private Function CanApproveAnything() As Boolean
        Dim table = AwaitingRows()
        ' Reads the DataTable rather than the view, so every bound row is checked whatever grid
        ' filter is applied.
        Return table IsNot Nothing AndAlso table.Rows.Cast(Of DataRow)().Any(AddressOf CanApproveOf)
    End Function

    Friend Sub UpdateApproveRail(ready As Boolean)
        Dim awaiting = Pages.SelectedTabPage Is AwaitingTab
        ' لا تظهر أزرار الاعتماد إلا في لوحة التسليمات المعلّقة وفيها صفّ يقبل الاعتماد
        Dim anyApprovable = awaiting AndAlso CanApproveAnything()
        ApproveSelectedButton.Visible = anyApprovable
        ApproveAllButton.Visible = anyApprovable
        CompareDocButton.Visible = awaiting AndAlso CanCompareAnything()
        ' لا يُفعّل اعتماد المختار إلا وفي الاختيار صفٌّ يقبل الاعتماد
        Dim hasApprovable = False
        ' The selection is scanned only when the tab has an approvable row, and the scan stops at
        ' the first match.
        If anyApprovable Then
            For Each handle As Integer In AwaitingView.GetSelectedRows()
                If CanApproveOf(AwaitingView.GetDataRow(handle)) Then
                    hasApprovable = True
                    Exit For
                End If
            Next
        End If
        ' Approve Selected needs an approvable row in the selection, while Approve All needs one
        ' anywhere in the table; both wait for the running batch.
        ApproveSelectedButton.Enabled = ready AndAlso Not _batchRunning AndAlso hasApprovable
        ApproveAllButton.Enabled = ready AndAlso Not _batchRunning AndAlso anyApprovable
    End Sub

    '===============================================================================
    '=== شريط الأجهزة ===
    '===============================================================================
    Private Function FocusedDevice() As DataRow
        If DevicesView.FocusedRowHandle < 0 Then Return Nothing
        Return DevicesView.GetDataRow(DevicesView.FocusedRowHandle)
    End Function

    Private Function HasDesktopDevices() As Boolean
        Dim table = TryCast(DevicesGrid.DataSource, DataTable)
        If table Is Nothing OrElse Not table.Columns.Contains("IsDesktop") Then Return False
        Return table.Rows.Cast(Of DataRow)().Any(Function(r) TextOf(r, "IsDesktop") = "True")
    End Function

    Friend Sub UpdateDevicesRail(ready As Boolean)
        Dim devices = Pages.SelectedTabPage Is DevicesTab
        Dim awaiting = Pages.SelectedTabPage Is AwaitingTab
        ' المستند المفتوح يخصّ الطلب لا الجهاز
        For Each button As Control In {RetryButton, CancelRequestButton, ResubmitButton, OpenDocumentButton}
            ' On the devices tab all four buttons are hidden. On the awaiting tab only
            ' OpenDocumentButton stays visible. Elsewhere the three management buttons also need
            ' _canManage, overriding what ApplyManageVisibility set.
            button.Visible = If(button Is OpenDocumentButton, Not devices, _canManage AndAlso Not devices AndAlso Not awaiting)
        Next
        Dim row = FocusedDevice()
        Dim desktop = row IsNot Nothing AndAlso TextOf(row, "IsDesktop") = "True"
        ' Stopped is read only for desktop devices, so a non-desktop row leaves both stop and
        ' resume disabled.
        Dim stopped = desktop AndAlso TextOf(row, "Stopped") = "True"
        StopDeviceButton.Visible = devices AndAlso _canManage
        ResumeDeviceButton.Visible = devices AndAlso _canManage
        StopDeviceButton.Enabled = ready AndAlso desktop AndAlso Not stopped
        ResumeDeviceButton.Enabled = ready AndAlso desktop AndAlso stopped
        ImportFileButton.Visible = devices AndAlso _canManage
        ' Import does not depend on the focused device; it is blocked only while an import is
        ' running.
        ImportFileButton.Enabled = ready AndAlso Not _importing
    End Sub

    ' يُستخرج مسارُ ملفٍ واحد، والتجربة تزرع مسار اختبار
    Private Function PickSyncFile() As String
        If TestPickFile IsNot Nothing Then Return TestPickFile()
        Using dialog As New OpenFileDialog
            dialog.Title = "اختر ملف المزامنة"
            dialog.Filter = "ملفات المزامنة (*.silasync)|*.silasync"
            dialog.CheckFileExists = True
            dialog.Multiselect = False
            ' Cancelling the dialog returns Nothing, which signals that no file was chosen.
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return Nothing
            Return dialog.FileName
        End Using
    End Function

    Private Sub DevicesView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) _
        Handles DevicesView.FocusedRowChanged
        UpdateCommands()
    End Sub

    Private Sub Selection_Changed(sender As Object, e As EventArgs) _
        Handles Pages.SelectedPageChanged, RequestsView.FocusedRowChanged, AwaitingView.FocusedRowChanged,
                AwaitingView.SelectionChanged
        ' Selection changes in the awaiting grid also recompute the buttons, because approve
        ' enablement depends on the whole selection and not only the focused row.
        UpdateCommands()
    End Sub

    Private Sub ApproveSelectedButton_Click(sender As Object, e As EventArgs) Handles ApproveSelectedButton.Click
        ' A second batch is refused while one is running, even if the button has not yet been
        ' disabled.
        If _batchRunning Then Return
        Dim rows As New List(Of DataRow)
        For Each handle As Integer In AwaitingView.GetSelectedRows()
            Dim row = AwaitingView.GetDataRow(handle)
            ' المُختار ما يقبل الاعتماد فحسب
            If CanApproveOf(row) Then rows.Add(row)
        Next
        ' Only approvable rows from the selection are passed on; the list may be empty.
        RunBatch(rows)
    End Sub

    Private Sub ApproveAllButton_Click(sender As Object, e As EventArgs) Handles ApproveAllButton.Click
        If _batchRunning Then Return
        Dim table = AwaitingRows()
        ' الظاهر قاطبةً لا ما كان مختارًا
        If table IsNot Nothing Then RunBatch(table.Rows.Cast(Of DataRow)().Where(AddressOf CanApproveOf).ToList())
    End Sub


    Private Shared Function DocumentsPhrase(count As Integer) As String
        ' Picks the Arabic count form: singular for 1, dual for 2, the numeral with the plural for
        ' 3 to 10, and the numeral with the accusative singular for everything else, including 0
        ' and 15.
        Select Case count
            Case 1 : Return "مستند واحد"
            Case 2 : Return "مستندان"
            Case 3 To 10 : Return count.ToString() & " مستندات"
            Case Else : Return count.ToString() & " مستندًا"
        End Select
    End Function

End Class
