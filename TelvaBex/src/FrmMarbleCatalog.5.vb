' Applies the results of finished save jobs to the in-memory catalog and to the services and
' technician-rate grids, and turns user actions into save jobs. Delete, copy-technicians, ribbon
' buttons and keyboard shortcuts each either change an unsaved row directly or mark a row and
' enqueue a SaveJob. The On…Saved/Removed/Copied handlers receive each job with the returned
' change and merge it back into _catalog and the grid tables. The _binding flag is raised around
' every programmatic row write, and _lastSide remembers the grid last entered so that Delete and
' Enter can act when focus sits elsewhere. Closing is held back while saving is in progress and
' asks for confirmation while failed rows remain.
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Zaldator
Imports TelvaBex.VelratoMarbleMath

Partial Public Class FrmMarbleCatalog
    Inherits XtraForm

#Region "نتائج الحفظ"
    ''' <summary>بعد حفظ مصنعية: تحديث الذاكرة وتصفير حالة السطر.</summary>
    Private Sub OnServiceSaved(ByVal job As SaveJob, ByVal change As VelratoMarbleCatalogChange)
        ' Prefers the service returned by the save and falls back to the definition the job sent
        ' when the change or its service is missing, so the memory update still runs.
        Dim saved = If(change Is Nothing OrElse change.Service Is Nothing, job.Definition, change.Service)
        ' Services are matched by ServiceItemID only. A hit copies the editable fields onto the
        ' existing object so other references to it stay valid. A miss adds the saved object and
        ' stamps AddedAt.
        Dim existing = _catalog.Services.FirstOrDefault(Function(s) s.ServiceItemID = saved.ServiceItemID)
        Dim isNew = existing Is Nothing
        If existing Is Nothing Then
            saved.AddedAt = DateTime.Now
            _catalog.Services.Add(saved)
        Else
            existing.ServiceName = saved.ServiceName
            existing.SalesUnit = saved.SalesUnit
            existing.SellingPrice = saved.SellingPrice
            existing.Enabled = saved.Enabled
            existing.Category = saved.Category
        End If
        ' The grid row is reset only when the job is still the latest for that row, so an older
        ' save finishing late cannot clear the state of a newer edit.
        If SeqStillCurrent(job) Then
            ' _binding is held True only while the form writes to the row, and Finally clears it
            ' even if a write throws.
            _binding = True
            Try
                job.Row("SaveState") = 0
                job.Row("SaveError") = ""
                ' The edited flags are cleared only for the parts this job actually sent: the
                ' price when WritePrice is set, and the category when the definition carried one.
                If job.WritePrice Then
                    job.Row("PriceEdited") = False
                End If
                If job.Definition.Category IsNot Nothing Then
                    job.Row("CategoryEdited") = False
                End If
                ' AddedAt is filled only for a newly added service whose row has no date yet, so
                ' an existing date is kept.
                If isNew AndAlso job.Row.IsNull("AddedAt") Then
                    job.Row("AddedAt") = DateTime.Now
                End If
            Finally
                _binding = False
            End Try
        End If
        ' The second argument is True only when a change came back and reports that the price was
        ' written. A null change passes False.
        NoteChange(change, change IsNot Nothing AndAlso change.PriceWritten)
        ' The status message appears only once no jobs remain queued, so each step of a multi-job
        ' save does not replace the message in turn.
        If _queue.Count = 0 Then
            SetStatus("حُفظت المصنعية «" & job.Label & "».")
        End If
    End Sub

    ''' <summary>بعد حفظ فني: تحديث الذاكرة وتصفير حالة السطر.</summary>
    Private Sub OnRateSaved(ByVal job As SaveJob, ByVal change As VelratoMarbleCatalogChange)
        ' Uses the first returned technician rate, or the job's own tariff when nothing came back.
        Dim saved = If(change Is Nothing OrElse change.TechnicianRates.Count = 0, job.Tariff, change.TechnicianRates(0))
        ' A technician rate is identified by the pair of service ID and technician tree ID. The
        ' same technician can appear under many services.
        Dim existing = _catalog.TechnicianRates.FirstOrDefault(Function(r) r.ServiceItemID = saved.ServiceItemID AndAlso
                                                                   r.TechnicianTreeID = saved.TechnicianTreeID)
        If existing Is Nothing Then
            _catalog.TechnicianRates.Add(saved)
        Else
            existing.WageUnit = saved.WageUnit
            existing.WageKind = saved.WageKind
            existing.WageRate = saved.WageRate
            existing.Enabled = saved.Enabled
            existing.TechnicianName = saved.TechnicianName
        End If
        If SeqStillCurrent(job) Then
            ' MarkRow with state 0 and empty error text resets the row's save state after a
            ' successful save.
            MarkRow(job, 0, "")
        End If
        NoteChange(change, False)
        If _queue.Count = 0 Then
            SetStatus("حُفظ الفني «" & job.Label & "».")
        End If
    End Sub

    ''' <summary>بعد حذف فني من المصنعية.</summary>
    Private Sub OnRateDeleted(ByVal job As SaveJob, ByVal change As VelratoMarbleCatalogChange)
        ' Removes every in-memory rate with this service/technician pair. Nothing happens if none
        ' remain.
        _catalog.TechnicianRates.RemoveAll(Function(r) r.ServiceItemID = job.ServiceID AndAlso r.TechnicianTreeID = job.TechnicianID)
        ' A job may carry no row. In that case only memory is updated.
        If job.Row IsNot Nothing Then
            DropRow(_rates, job.Row)
        End If
        NoteChange(change, False)
        SetStatus("حُذف الفني «" & job.Label & "» من المصنعية.")
    End Sub

    ''' <summary>
    ''' بعد حذف مصنعية: إن كانت مستعملة في فواتير فهي موقوفة لا محذوفة،
    ''' وإلا تُزال هي وفنيوها من الذاكرة ومن الشبكتين.
    ''' </summary>
    Private Sub OnServiceRemoved(ByVal job As SaveJob, ByVal change As VelratoMarbleCatalogChange)
        ' A null change is treated as a plain deletion. Only the DisabledInUse outcome keeps the
        ' service, because it is referenced by invoices.
        If If(change Is Nothing, SilaMarbleCatalogOutcome.Deleted, change.Outcome) = SilaMarbleCatalogOutcome.DisabledInUse Then
            Dim existing = _catalog.Services.FirstOrDefault(Function(s) s.ServiceItemID = job.ServiceID)
            If existing IsNot Nothing Then
                existing.Enabled = False
            End If
            ' The row can already be detached if it was dropped from the grid while the job ran.
            ' Writing to it is skipped in that case.
            If job.Row IsNot Nothing AndAlso job.Row.RowState <> DataRowState.Detached Then
                _binding = True
                Try
                    job.Row("Enabled") = False
                    job.Row("SaveState") = 0
                    job.Row("SaveError") = ""
                Finally
                    _binding = False
                End Try
            End If
            NoteChange(change, False)
            SetStatus("المصنعية «" & job.Label & "» مستعملة في فواتير؛ أُوقفت بدل حذفها، والفواتير السابقة كما هي.")
            Return
        End If
        ' A real deletion removes the service and all of its technician rates from memory, then
        ' their rows from the rates grid table.
        _catalog.Services.RemoveAll(Function(s) s.ServiceItemID = job.ServiceID)
        _catalog.TechnicianRates.RemoveAll(Function(r) r.ServiceItemID = job.ServiceID)
        _binding = True
        Try
            ' ToList takes a snapshot first, because removing rows from a DataRowCollection while
            ' enumerating it would throw.
            For Each rw As DataRow In _rates.Rows.Cast(Of DataRow)().
                Where(Function(r) Lng(r("ServiceItemID")) = job.ServiceID).ToList()
                _rates.Rows.Remove(rw)
            Next
        Finally
            _binding = False
        End Try
        If job.Row IsNot Nothing Then
            DropRow(_services, job.Row)
        End If
        ' Refreshes the rates grid, since its rows for the removed service are gone and the
        ' focused service may have changed.
        ShowRatesOfFocusedService()
        NoteChange(change, False)
        SetStatus("حُذفت المصنعية «" & job.Label & "».")
    End Sub

    ''' <summary>بعد نسخ الفنيين الناقصين: يُضاف كل فني جديد إلى الذاكرة وإلى شبكة الفنيين.</summary>
    Private Sub OnRatesCopied(ByVal job As SaveJob, ByVal change As VelratoMarbleCatalogChange)
        ' A null change is treated as an empty list, which leads to the "nothing to copy" message
        ' below.
        Dim copied As List(Of VelratoMarbleTechnicianRate) = If(change Is Nothing, New List(Of VelratoMarbleTechnicianRate)(), change.TechnicianRates)
        _binding = True
        Try
            For Each rate As VelratoMarbleTechnicianRate In copied
                ' A rate whose service/technician pair already exists in memory is skipped, so
                ' repeated copies add no duplicates.
                If Not _catalog.TechnicianRates.Any(Function(x) x.ServiceItemID = rate.ServiceItemID AndAlso
                                                        x.TechnicianTreeID = rate.TechnicianTreeID) Then
                    _catalog.TechnicianRates.Add(rate)
                    ' Only rates of the Value kind get a wage unit in the first unit column. Other
                    ' kinds get DBNull there, while the raw unit is still stored in the next
                    ' column.
                    Dim isValue = rate.WageKind = SilaMarbleRateKind.Value
                    ' Column order is service ID, technician ID, rate text, the unit shown only
                    ' for Value rates, the raw unit, enabled, then save state 0, empty error and
                    ' 0. The rate text is blank when _allowWages is off.
                    _rates.Rows.Add(rate.ServiceItemID, rate.TechnicianTreeID,
                                    If(_allowWages, VelratoMarbleMath.RateText(rate.WageKind, rate.WageRate), ""),
                                    If(isValue, CObj(CInt(rate.WageUnit)), DBNull.Value),
                                    CInt(rate.WageUnit), rate.Enabled, 0, "", 0)
                    ' The technician list backs the technician name lookup, so a technician new to
                    ' this form is added there so its name can be shown.
                    If Not _technicians.Rows.Cast(Of DataRow)().Any(Function(t) Lng(t("TechnicianTreeID")) = rate.TechnicianTreeID) Then
                        _technicians.Rows.Add(rate.TechnicianTreeID, rate.TechnicianName)
                    End If
                End If
            Next
        Finally
            _binding = False
        End Try
        ' NoteChange runs only when something was returned. The count in the message is the size
        ' of the returned list.
        If copied.Count > 0 Then
            NoteChange(change, False)
        End If
        SetStatus(If(copied.Count = 0,
                     "لا يوجد فني ناقص للنسخ؛ المصنعية فيها فنيو المصدر كلهم.",
                     "نُسخ " & copied.Count.ToString(CultureInfo.InvariantCulture) & " فني إلى «" & job.Label & "»."))
    End Sub
#End Region

#Region "التثبيت والحذف"
    ''' <summary>تثبيت أي تعديل مفتوح في الشبكتين؛ يُرجع False إن رُفض تعديل وأُلغي.</summary>
    Friend Function CommitEdits() As Boolean
        ' Each grid is tried even if the other fails. The result is True only when both committed
        ' or neither was editing.
        Dim ok = True
        For Each view As GridView In New GridView() {GridViewServices, GridViewRates}
            If view.IsEditing Then
                ' When the editor value is rejected, the row edit is cancelled and
                ' UpdateCurrentRow is skipped for this view.
                If Not view.PostEditor() Then
                    view.CancelUpdateCurrentRow()
                    ok = False
                    Continue For
                End If
                view.CloseEditor()
            End If
            ' Committing the row can still fail row validation. The row edit is then cancelled so
            ' the grid does not stay stuck on it.
            If Not view.UpdateCurrentRow() Then
                view.CancelUpdateCurrentRow()
                ok = False
            End If
        Next
        Return ok
    End Function

    Private Function AskYesNo(ByVal question As String, ByVal caption As String) As Boolean
        ' The default button is Button2 (No), so an Enter pressed by mistake does not confirm.
        Return XtraMessageBox.Show(Me, question, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                   MessageBoxDefaultButton.Button2) = DialogResult.Yes
    End Function

    ''' <summary>حذف المحدد في الشبكة التي فيها التركيز (أو آخر شبكة دخلها المستخدم).</summary>
    Friend Sub DeleteFocused()
        ' Open edits are committed first so the delete reads the values the user just typed.
        CommitEdits()
        ' ActiveSide returns 0 when neither grid holds focus, for example after a ribbon click,
        ' and _lastSide then decides. Any side other than 2 deletes a service.
        If If(ActiveSide() = 0, _lastSide, ActiveSide()) = 2 Then
            DeleteFocusedRate()
            Return
        End If
        DeleteFocusedService()
    End Sub

    Private Sub DeleteFocusedRate()
        Dim row = FocusedRateRow()
        ' A row without a technician ID is an unfinished new row, so there is nothing to delete
        ' yet.
        If row Is Nothing OrElse row.IsNull("TechnicianTreeID") Then
            SetStatus("اختر الفني الذي تريد حذفه أولًا.")
            Return
        End If
        Dim serviceID = Lng(row("ServiceItemID"))
        Dim technicianID = Lng(row("TechnicianTreeID"))
        Dim techName = TechnicianNameOf(technicianID)
        If Confirm("حذف الفني «" & techName & "» من هذه المصنعية؟", "حذف فني") Then
            'فني لم يُحفظ بعد: يُزال من الشبكة ومن المهام فقط
            If Not _catalog.TechnicianRates.Any(Function(r) r.ServiceItemID = serviceID AndAlso r.TechnicianTreeID = technicianID) Then
                _queue.RemoveAll(Function(j) j.Row Is row)
                DropRow(_rates, row)
                SetStatus("أُزيل الفني «" & techName & "» الذي لم يُحفظ.")
                Return
            End If
            ' SaveState 1 marks the row as pending while the DeleteRate job waits. OnRateDeleted
            ' later removes it.
            MarkRowOnly(row, 1)
            Enqueue(New SaveJob With {
                .Kind = JobKind.DeleteRate,
                .ServiceID = serviceID,
                .TechnicianID = technicianID,
                .Row = row,
                .Label = techName})
        End If
    End Sub

    Private Sub DeleteFocusedService()
        Dim row = FocusedServiceRow()
        If row Is Nothing Then
            SetStatus("اختر المصنعية التي تريد حذفها أولًا.")
            Return
        End If
        Dim serviceID = Lng(row("ServiceItemID"))
        Dim serviceName = Txt(row("ServiceName"))
        If Confirm("حذف المصنعية «" & serviceName & "»؟" & vbCrLf &
                   "إن كانت مستعملة في فواتير فلن تُحذف بل تُوقف، والفواتير السابقة تبقى كما هي.", "حذف مصنعية") Then
            'مصنعية لم تُحفظ بعد: تُزال من الشبكة ومن المهام فقط
            If Not _catalog.Services.Any(Function(s) s.ServiceItemID = serviceID) Then
                ' Rate rows of the unsaved service are collected first, so queued jobs pointing at
                ' them can be dropped along with the service row's own jobs.
                Dim rateRows = _rates.Rows.Cast(Of DataRow)().
                    Where(Function(r) Lng(r("ServiceItemID")) = serviceID).ToList()
                _queue.RemoveAll(Function(j) j.Row Is row OrElse (j.Row IsNot Nothing AndAlso rateRows.Contains(j.Row)))
                _binding = True
                Try
                    For Each rw As DataRow In rateRows
                        _rates.Rows.Remove(rw)
                    Next
                Finally
                    _binding = False
                End Try
                DropRow(_services, row)
                ShowRatesOfFocusedService()
                SetStatus("أُزيلت المصنعية «" & serviceName & "» التي لم تُحفظ.")
                Return
            End If
            ' A saved service is only marked and queued. OnServiceRemoved decides later between
            ' removal and disabling.
            MarkRowOnly(row, 1)
            Enqueue(New SaveJob With {
                .Kind = JobKind.RemoveService,
                .ServiceID = serviceID,
                .Row = row,
                .Label = serviceName})
        End If
    End Sub

    ''' <summary>
    ''' Sets only the save state, without touching the error text, and keeps _binding raised during
    ''' the write.
    ''' </summary>
    Private Sub MarkRowOnly(ByVal row As DataRow, ByVal state As Integer)
        _binding = True
        Try
            row("SaveState") = state
        Finally
            _binding = False
        End Try
    End Sub
#End Region

#Region "اللوحة: إضافة فنيين ناقصين من مصنعية أخرى"
    ''' <summary>
    ''' The service row that was focused when the copy panel opened. ApplyCopy reads its target from
    ''' this field, not from the current focus.
    ''' </summary>
    Private _copyTargetRow As DataRow

    ''' <summary>
    ''' لوحة «إضافة فنيين ناقصين من مصنعية أخرى»: يختار المستخدم مصنعية مصدر
    ''' فيُضاف فنيوها الذين لا يوجدون لدى المصنعية المختارة، وتُسجَّل العملية
    ''' كمهمة «نسخ فنيين» واحدة.
    ''' </summary>
    Friend Sub ShowCopyPanel()
        'أي تعديل مفتوح قبل أن تتغير اللوحة
        CommitEdits()
        ' The target is taken now, before focus moves into the copy grid.
        Dim targetRow = FocusedServiceRow()
        If targetRow Is Nothing Then
            SetStatus("اختر المصنعية التي تنسخ الفنيين إليها أولًا.")
            Return
        End If
        Dim targetID = Lng(targetRow("ServiceItemID"))
        'قائمة المصنعيات الأخرى التي فيها فنيون (تمنع نسخ الفراغ)
        Dim dt As New DataTable()
        dt.Columns.Add("ServiceItemID", GetType(Long))
        dt.Columns.Add("ServiceName", GetType(String))
        dt.Columns.Add("TechnicianCount", GetType(Integer))
        For Each rw As DataRow In _services.Rows
            Dim sid = Lng(rw("ServiceItemID"))
            ' The target itself and rows with ID 0 or below are excluded; such IDs are not valid
            ' copy sources.
            If sid = targetID OrElse sid <= 0 Then Continue For
            ' Each candidate's technicians are counted by scanning the rates table. For example, a
            ' service with 3 rate rows is listed with count 3, and one with 0 is left out.
            Dim count = _rates.Rows.Cast(Of DataRow)().
                Count(Function(r) Lng(r("ServiceItemID")) = sid)
            If count > 0 Then
                dt.Rows.Add(sid, Txt(rw("ServiceName")), count)
            End If
        Next
        ' With no candidate the panel is not shown at all, so an empty chooser never appears.
        If dt.Rows.Count = 0 Then
            SetStatus("لا توجد مصنعية أخرى فيها فنيون لننسخ منها.")
            Return
        End If
        GroupCopy.Text = "نسخ الفنيين إلى المصنعية: " & Txt(targetRow("ServiceName"))
        GridControlCopy.DataSource = dt
        _copyTargetRow = targetRow
        GroupCopy.Visible = True
        'التركيز على اختيار المصدر، لا يُحفظ شيء إلى حين الموافقة
        GridControlCopy.Focus()
        SetStatus("اختر المصنعية التي تنسخ منها، ثم Enter. الفنيون الموجودون عندك لا يتكررون.")
    End Sub

    ''' <summary>إغلاق اللوحة (Esc أو إلغاء).</summary>
    Friend Sub CloseCopyPanel()
        ' Hiding the panel is enough to dismiss it; _copyTargetRow is left as is and is replaced
        ' when the panel is next opened.
        GroupCopy.Visible = False
        GridControlServices.Focus()
    End Sub

    Private Sub CopyDoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCopyDo.Click
        ApplyCopy()
    End Sub

    Private Sub CopyCancelClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCopyCancel.Click
        CloseCopyPanel()
    End Sub

    Private Sub CopyGridDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridControlCopy.DoubleClick
        ApplyCopy()
    End Sub

    ''' <summary>
    ''' تنفيذ النسخ: تُضاف إلى قائمة المهام مهمة «نسخ فنيين» من المصنعية المصدر
    ''' إلى المصنعية المختارة.
    ''' </summary>
    Friend Sub ApplyCopy()
        ' Enter and double-click both route here, so the hidden-panel check stops a stray call
        ' from queueing a job.
        If Not GroupCopy.Visible Then Return
        Dim srcRow = GridViewCopy.GetFocusedDataRow()
        Dim targetRow = _copyTargetRow
        ' A target row that was detached while the panel was open, for example removed by a
        ' delete, cancels the copy silently.
        If srcRow Is Nothing OrElse targetRow Is Nothing OrElse targetRow.RowState = DataRowState.Detached Then Return
        ' The job carries no grid row. OnRatesCopied adds new rate rows itself from the returned
        ' rates.
        Dim job As New SaveJob With {
            .Kind = JobKind.CopyRates,
            .ServiceID = Lng(targetRow("ServiceItemID")),
            .SourceServiceID = Lng(srcRow("ServiceItemID")),
            .Label = Txt(targetRow("ServiceName"))}
        ' The target is the service row that was focused when the panel was opened, read before
        ' the panel closes.
        CloseCopyPanel()
        Enqueue(job)
    End Sub

#End Region

#Region "أزرار الشريط"
    Private Sub SaveClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        ' The save and refresh tasks are handed to FireAndReport instead of being awaited in the
        ' click handler.
        FireAndReport(SaveAllAsync())
    End Sub

    Private Sub NewServiceClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnNewService.Click
        ChooseNewService()
    End Sub

    Private Sub NewRateClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnNewRate.Click
        ' The new-rate row belongs to the focused service, so a service must be focused after
        ' pending edits are committed.
        CommitEdits()
        If FocusedServiceRow() Is Nothing Then
            SetStatus("اختر المصنعية أولًا ثم أضف فنيها.")
            Return
        End If
        FocusNewRateRow()
    End Sub

    Private Sub DeleteClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnDelete.Click
        DeleteFocused()
    End Sub

    Private Sub CopyRatesClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCopyRates.Click
        ShowCopyPanel()
    End Sub

    Private Sub RefreshClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnRefresh.Click
        FireAndReport(RefreshCatalogAsync())
    End Sub

    Private Sub CloseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClose.Click
        Close()
    End Sub
#End Region

#Region "معالجات الشبكتين"
    Private Sub ServicesGridEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridControlServices.Enter
        ' Remembered so Delete can still target this grid when focus has left both grids.
        _lastSide = 1
    End Sub

    Private Sub RatesGridEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridControlRates.Enter
        _lastSide = 2
    End Sub

    ''' <summary>
    ''' عند انتقال التركيز إلى خارج الشبكة: يُثبَّت أي تعديل مفتوح فيها
    ''' فيدخل التغيير الذاكرة قبل أن يبدأ الحفظ.
    ''' </summary>
    Private Sub ServicesGridLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridControlServices.Leave
        CommitOnLeave(GridViewServices)
    End Sub
    Private Sub RatesGridLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridControlRates.Leave
        CommitOnLeave(GridViewRates)
    End Sub
    ''' <summary>
    ''' Unlike CommitEdits, a failed post or row update is not cancelled here, so the user's
    ''' unfinished edit stays in place.
    ''' </summary>
    Private Sub CommitOnLeave(ByVal view As GridView)
        'نتحاشى اللعب في لحظة الإغلاق أو بعد التخلص، وعند فتح شاشة اللوكب
        If _lookupOpen OrElse IsDisposed OrElse Disposing Then Return
        If view.IsEditing Then
            If Not view.PostEditor() Then Return
            view.CloseEditor()
        End If
        view.UpdateCurrentRow()
    End Sub

    Private Sub PriceKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PriceRepository.KeyPress
        TelvaBexModule.OBJ.AllowDicemal(sender, e, 3)
    End Sub

    ''' <summary>العرض الموافق للشبكة (المصنعيات أو الفنيين أو النسخ).</summary>
    Private Function ViewOf(ByVal side As Integer) As GridView
        ' Side 0 and any unknown value fall back to the services view.
        Select Case side
            Case 3 : Return GridViewCopy
            Case 2 : Return GridViewRates
            Case Else : Return GridViewServices
        End Select
    End Function
#End Region

#Region "تنقل Enter الموحد (يشمل الشبكة ولوحة النسخ)"
    ''' <summary>
    ''' الجانب (المصنعيات أو الفنيين أو لوحة النسخ) الذي فيه التركيز حاليًا،
    ''' اعتمادًا على التركيز الفعلي في الشاشة، فيظل ضبط Enter حيث وقع التركيز.
    ''' </summary>
    Friend Function ActiveSide() As Integer
        ' Rates are checked before services. The copy grid counts only while its panel is visible.
        If GridControlRates.ContainsFocus Then Return 2
        If GridControlServices.ContainsFocus Then Return 1
        If GroupCopy.Visible AndAlso GridControlCopy.ContainsFocus Then Return 3
        Return 0
    End Function

    ''' <summary>
    ''' المحرر الذي يحوز التركيز فعلاً (BaseEdit مباشر، وإلا أول BaseEdit بين أسلافه).
    ''' </summary>
    Private Shared Function FocusedEdit() As BaseEdit
        ' Uses the native focused window handle, because focus can sit in a child window of an
        ' editor rather than the editor control itself.
        Dim hwnd = GetFocus()
        If hwnd = IntPtr.Zero Then Return Nothing
        Dim c = Control.FromChildHandle(hwnd)
        ' Climbs from the focused control through its parents until a DevExpress BaseEdit is
        ' found, so the inner text box of an editor resolves to the editor.
        While c IsNot Nothing
            Dim edit = TryCast(c, BaseEdit)
            If edit IsNot Nothing Then Return edit
            c = c.Parent
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' هل يحوز التركيزَ محررٌ غير محرر الشبكة النشط (كلوحة البحث)؟ فيُترك له
    ''' Enter وDelete.
    ''' </summary>
    Private Function FindPanelOwnsFocus(ByVal side As Integer) As Boolean
        Dim f = FocusedEdit()
        ' True when a BaseEdit that is not the grid's active in-place editor holds focus. This
        ' includes the case where the grid has no active editor but a find panel box is focused.
        Return f IsNot Nothing AndAlso Not ReferenceEquals(f, ViewOf(side).ActiveEditor)
    End Function

    ''' <summary>
    ''' تنفيذ مفاتيح الاختصار الدائمة للشاشة: F10 حفظ، F5 تحديث، Esc إغلاق
    ''' لوحة النسخ، Delete حذف المحدد، Enter للتدقيق والتنقل. يُرجع True إذا استُهلك
    ''' المفتاح فلا يُمرَّر للعناصر الأخرى.
    ''' </summary>
    Friend Function HandleCommandKey(ByVal keyData As Keys) As Boolean
        ' Keys that do not meet their condition fall through to False and go on to normal
        ' processing.
        Select Case keyData
            Case Keys.F10
                FireAndReport(SaveAllAsync())
                Return True
            Case Keys.F5
                FireAndReport(RefreshCatalogAsync())
                Return True
            Case Keys.Escape
                If GroupCopy.Visible AndAlso Not _lookupOpen Then
                    CloseCopyPanel()
                    Return True
                End If
            Case Keys.Delete
                Dim delSide = ActiveSide()
                ' Delete is not taken while a cell editor is open or the find panel has focus, so
                ' it keeps deleting text there.
                If (delSide = 1 OrElse delSide = 2) AndAlso
                    Not ViewOf(delSide).IsEditing AndAlso
                    Not FindPanelOwnsFocus(delSide) Then
                    DeleteFocused()
                    Return True
                End If
            Case Keys.Enter
                Dim enterSide = ActiveSide()
                ' In the copy panel, Enter confirms the chosen source service.
                If enterSide = 3 Then
                    ApplyCopy()
                    Return True
                ElseIf (enterSide = 1 OrElse enterSide = 2) AndAlso
                    Not FindPanelOwnsFocus(enterSide) Then
                    Return HandleGridEnter(enterSide)
                End If
        End Select
        Return False
    End Function

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message,
        ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Keys are ignored while the form is disposing, so handlers do not touch controls being
        ' torn down.
        If Not IsDisposed AndAlso Not Disposing AndAlso HandleCommandKey(keyData) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' هل المحطة ضمن ترتيب Enter: عمود مرئي قابل للتحرير؛ عمود الاسم (المصنعية
    ''' أو الفني) محطة في الصف الجديد وحده، ووحدة الأجر محطة حين يكون الأجر قيمة.
    ''' </summary>
    Private Function IsEnterStop(ByVal side As Integer, ByVal column As GridColumn, ByVal handle As Integer) As Boolean
        ' Example: on the rates grid, the technician name column is a stop only on the new-item
        ' row. The wage unit is a stop only when the row's rate kind is Value, and the rate text
        ' is always a stop if visible and editable.
        If Not column.Visible OrElse Not column.OptionsColumn.AllowEdit Then Return False
        Dim addingRow = (handle = GridControl.NewItemRowHandle)
        If side = 1 Then
            If column Is colServiceName Then Return addingRow
            Return (column Is colSalesUnit OrElse column Is colSellingPrice OrElse column Is colCategory)
        End If
        If column Is colTechnicianName Then Return addingRow
        If column Is colWageUnit Then Return (RateKindOfCell(handle) = SilaMarbleRateKind.Value)
        Return (column Is colRateText)
    End Function

    ''' <summary>المحطة التالية في ترتيب Enter داخل الشبكة.</summary>
    Private Function NextStop(ByVal side As Integer, ByVal view As GridView, ByVal handle As Integer) As GridColumn
        Dim current = view.FocusedColumn
        Dim ordered = view.VisibleColumns.Cast(Of GridColumn)().OrderBy(Function(c) c.VisibleIndex).ToList()
        ' An unfocused column gives -1, which becomes start index 0, so the search begins at the
        ' first visible column. With a focused column at index 1, the search starts at index 2.
        Dim startIndex = If(current Is Nothing, -1, ordered.IndexOf(current)) + 1
        For i = startIndex To ordered.Count - 1
            If IsEnterStop(side, ordered(i), handle) Then Return ordered(i)
        Next
        Return Nothing
    End Function

    ''' <summary>أول محطة ضمن ترتيب Enter في سطر معين.</summary>
    Private Function FirstStop(ByVal side As Integer, ByVal view As GridView, ByVal handle As Integer) As GridColumn
        Return view.VisibleColumns.Cast(Of GridColumn)().OrderBy(Function(c) c.VisibleIndex).
            FirstOrDefault(Function(c) IsEnterStop(side, c, handle))
    End Function

    ''' <summary>
    ''' تدقيق وانتقال Enter في الشبكة: التنقل يَعبُر كل محطة قابلة للتحرير بالترتيب،
    ''' ويُثبت الخلية ويفتح التالية للتحرير، ولا ينتقل إلى الحقل التالي إلا بعد تدقيق
    ''' الحقل الحالي.
    ''' </summary>
    Private Function HandleGridEnter(ByVal side As Integer) As Boolean
        Dim view = ViewOf(side)
        Dim popup = TryCast(view.ActiveEditor, PopupBaseEdit)
        ' While a dropdown is open, Enter is left to the popup so it picks the highlighted item.
        If popup IsNot Nothing AndAlso popup.IsPopupOpen Then Return False
        Dim h = view.FocusedRowHandle
        If h = GridControl.InvalidRowHandle OrElse view.FocusedColumn Is Nothing Then Return False
        Dim onNewRow = (h = GridControl.NewItemRowHandle)
        'شاشة اللوكب للمصنعيات: إن لم يُختَر اسمها بعد
        If side = 1 AndAlso onNewRow AndAlso view.FocusedColumn Is colServiceName AndAlso
            Lng(view.GetRowCellValue(h, colServiceID)) <= 0 Then
            ChooseNewService()
            Return True
        End If
        'شاشة اللوكب للفنيين: إن لم يُختَر اسم الفني بعد
        If side = 2 AndAlso view.FocusedColumn Is colTechnicianName AndAlso
            Lng(view.GetRowCellValue(h, colTechnicianName)) <= 0 Then
            ' With no technicians loaded for the lookup, the tree chooser is used. Otherwise the
            ' cell's lookup editor is opened, showing the editor first if needed.
            If _technicians.Rows.Count = 0 Then
                ChooseTechnicianFromTree()
            Else
                Dim look = TryCast(view.ActiveEditor, LookUpEdit)
                If look Is Nothing Then
                    view.ShowEditor()
                    look = TryCast(view.ActiveEditor, LookUpEdit)
                End If
                look?.ShowPopup()
            End If
            Return True
        End If
        If view.IsEditing Then
            ' A rejected value keeps focus on the current cell while still consuming the key.
            If Not view.PostEditor() Then Return True
            view.CloseEditor()
        End If
        Dim nextColumn = NextStop(side, view, h)
        If nextColumn IsNot Nothing Then
            view.FocusedColumn = nextColumn
            view.ShowEditor()
            Return True
        End If
        ' Past the last stop, the row is committed. A failed commit keeps the user on the row.
        If Not view.UpdateCurrentRow() Then Return True
        ' On the new-item row, focus stays put after the commit.
        If onNewRow Then Return True
        Dim nextHandle = h + 1
        ' Moves to the next data row's first stop. After the last row, it goes to the new-item row
        ' when the view shows one.
        If nextHandle < view.DataRowCount Then
            view.FocusedRowHandle = nextHandle
            Dim first = FirstStop(side, view, nextHandle)
            If first IsNot Nothing Then
                view.FocusedColumn = first
                view.ShowEditor()
            End If
        ElseIf view.OptionsView.NewItemRowPosition <> NewItemRowPosition.None Then
            view.FocusedRowHandle = GridControl.NewItemRowHandle
            Dim first = FirstStop(side, view, GridControl.NewItemRowHandle)
            If first IsNot Nothing Then
                view.FocusedColumn = first
                view.ShowEditor()
            End If
        End If
        Return True
    End Function
#End Region

#Region "الحفظ والخروج"

    ''' <summary>عند إغلاق الشاشة.</summary>
    Private Sub CatalogClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Once _closing is set, later FormClosing events pass through without prompting again.
        If _closing Then Return
        CommitEdits()
        ' While a save runs, closing is cancelled and _closeRequested records the request.
        If IsSaving Then
            'رسالة الحالة كافية هنا: تُغلق الشاشة بعد انتهاء الحفظ.
            e.Cancel = True
            _closeRequested = True
            SetStatus("جارٍ الحفظ… تُغلق الشاشة بعد انتهائه.")
            Return
        End If
        ' Rows that failed to save are lost on close, so the user must confirm. Answering No keeps
        ' the form open.
        If AnyFailedRows() AndAlso Not Confirm("بعض السطور لم تُحفظ وستضيع إن أغلقت الآن. هل تغلق؟",
                "إغلاق") Then
            e.Cancel = True
            Return
        End If
        _closing = True
    End Sub
#End Region

End Class
