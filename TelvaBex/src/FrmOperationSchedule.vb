' Shows operating-room bookings in a DevExpress scheduler and lets permitted users open them,
' create them or change their status. Load checks permissions and calls RefreshSchedule, which
' reads rooms and bookings for the range worked out by GetRange and passes them to BindSchedule to
' rebuild resources, appointments and guidance text. The date, mode and doctor controls change
' shared state (mode, selectedDoctorNo, DateField) and then reload. The binding flag blocks those
' reloads while the code itself sets the date or rebuilds the view. When ReminderTarget is set,
' the form becomes a read-only view of that single booking.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Data
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.Drawing

''' <summary>Operations timetable (DevExpress scheduler). Time runs down the rows; the columns are
''' rooms, surgeons or days, depending on the active mode. The status colours are blended from the
''' TelvaBex theme and follow it as the skin changes.</summary>
Partial Public Class FrmOperationSchedule
    Private Const ModeDay As String = "DAY"
    Private Const ModeWeek As String = "WEEK"
    Private Const ModeDoctor As String = "DOCTOR"
    ''' <summary>
    ''' Empty until Load fills it; RefreshSchedule does nothing while it stays empty, which also
    ''' covers preview use.
    ''' </summary>
    Private connectionString As String = ""
    Private userNo As Long
    ''' <summary>
    ''' Surgeon number linked to the current user, passed on to every save; it is resolved only when
    ''' not opened from a reminder.
    ''' </summary>
    Private actingDocNo As Long
    ''' <summary>
    ''' 0 means no surgeon is picked, which in doctor mode switches between per-surgeon columns and
    ''' a single-surgeon week.
    ''' </summary>
    Private selectedDoctorNo As Long
    Private editable As Boolean
    Private mode As String = ModeDay
    Private bookings As DataTable
    Private rooms As DataTable
    ''' <summary>
    ''' First and last day actually loaded by the last BindSchedule, so VisibleIntervalMoved can
    ''' tell when the user scrolls outside them.
    ''' </summary>
    Private loadedFirst As Date
    Private loadedLast As Date
    ''' <summary>
    ''' True while code sets DateField or rebuilds the scheduler, so DateChanged and
    ''' VisibleIntervalMoved do not start a reload of their own.
    ''' </summary>
    Private binding As Boolean
    ''' <summary>
    ''' The three menu fields carry the right-click target from SchedulerMouseUp to MenuClicked,
    ''' because the popup is shown before any item is chosen.
    ''' </summary>
    Private menuBookingId As Long
    Private menuSlotStart As Date
    Private menuSlotResource As Object
    ''' <summary>
    ''' When set, the form shows and marks read only this booking, with editing and navigation
    ''' turned off.
    ''' </summary>
    Friend Property ReminderTarget As VelratoReminderItem
    Friend Property ReminderReadRecorded As Boolean
    ''' <summary>
    ''' Preview skips permissions and all database reads, but leaves the form editable.
    ''' </summary>
    Friend Property PreviewMode As Boolean

    Private Sub ScheduleLoad(sender As Object, e As EventArgs) Handles Me.Load
        ApplyStatusColors()
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf SkinChanged

        If PreviewMode Then
            editable = True
        Else
            Try
                MedicalServicePermissions.Configure()
                ' The user value must parse as a whole number; otherwise loading stops through the
                ' catch below.
                If Not Long.TryParse(Convert.ToString(TelvaBexModule.User, CultureInfo.InvariantCulture), userNo) Then Throw New UnauthorizedAccessException("تعذر تحديد المستخدم.")
                ' A reminder-driven view skips the Read permission check and is always read-only.
                If ReminderTarget Is Nothing Then
                    If Not MedicalServicePermissions.IsOperationScheduleAllowed("Read", userNo) Then Throw New UnauthorizedAccessException("لا تملك صلاحية عرض جدول العمليات.")
                    editable = MedicalServicePermissions.IsOperationScheduleAllowed("Edit", userNo)
                Else
                    editable = False
                End If
                NewButton.Visible = editable
                EditButton.Visible = True

                ' Guarded so that setting today's date does not trigger a reload before the
                ' connection string exists.
                binding = True
                DateField.EditValue = Date.Today
                binding = False
                connectionString = TelvaBexModule.OBJ.SQLconn.ConnectionString
                If ReminderTarget Is Nothing Then actingDocNo = ClinicalRecordRevisionService.ResolveDoctorNo(connectionString, userNo)
                RefreshSchedule()
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmOperationSchedule.ScheduleLoad", Me, ex.Message, MessageBoxIcon.Exclamation, "")
                ' Deferred so the form closes after the Load handler has returned, not in the
                ' middle of it.
                BeginInvoke(New Action(AddressOf Close))
            End Try
        End If
    End Sub

    Private Sub ScheduleClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The skin event is static, so the handler must be removed here or the closed form would
        ' stay referenced and keep receiving it.
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf SkinChanged
    End Sub

    Private Sub SkinChanged(sender As Object, e As EventArgs)
        ' Guards against a skin change reaching a form that is already disposed.
        If IsDisposed Then Return
        ApplyStatusColors()
        SchedulerControl1.Refresh()
    End Sub

    ''' <summary>Pastels, kept in the fixed palette order PLANNED, IN_PROGRESS, DONE, CANCELLED.
    ''' Each label colour is the theme colour blended with the window colour; the legend swatches
    ''' take the same pastel as fill and the raw theme colour as border.</summary>
    Private Sub ApplyStatusColors()
        Dim status() As Color = {
            VelratoWorkspaceThemeHelper.PrimaryColor,
            VelratoWorkspaceThemeHelper.WarningColor,
            VelratoWorkspaceThemeHelper.SuccessColor,
            VelratoWorkspaceThemeHelper.DisabledTextColor}
        Dim swatches() As LabelControl = {LegendPlannedSwatch, LegendProgressSwatch, LegendDoneSwatch, LegendCancelledSwatch}
        ' Dark themes blend in more of the status colour, so the pastel stays visible against a
        ' dark window.
        Dim pastelAmount As Single = If(VelratoWorkspaceThemeHelper.IsDarkTheme, 0.45F, 0.3F)
        For index As Integer = 0 To status.Length - 1
            ' Label ids are 1 to 4 in palette order, matching StatusLabelId; a missing label is
            ' skipped but its swatch is still coloured.
            Dim label As AppointmentLabel = SchedulerStorage1.Appointments.Labels.GetById(index + 1)
            Dim pastel As Color = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, status(index), pastelAmount)
            If label IsNot Nothing Then label.Color = pastel
            swatches(index).Appearance.BackColor = pastel
            swatches(index).Appearance.BorderColor = status(index)
            swatches(index).Appearance.Options.UseBackColor = True
            swatches(index).Appearance.Options.UseBorderColor = True
        Next
    End Sub

    Private Shared Function StatusLabelId(status As String) As Integer
        ' Null becomes empty and the text is trimmed and upper-cased, so " done " gives 3. Any
        ' unknown or empty status falls back to 1, the planned colour.
        Select Case (If(status, "")).Trim().ToUpperInvariant()
            Case "IN_PROGRESS" : Return 2
            Case "DONE" : Return 3
            Case "CANCELLED" : Return 4
            Case Else : Return 1
        End Select
    End Function

    ''' <summary>In doctor mode with no surgeon picked, each surgeon gets a column for the selected
    ''' day; once a surgeon is picked, the week view shows only that surgeon's bookings.</summary>
    Private ReadOnly Property ByDoctorColumns As Boolean
        Get
            Return mode = ModeDoctor AndAlso selectedDoctorNo = 0
        End Get
    End Property

    Private ReadOnly Property DayLayout As Boolean
        Get
            ' Plain day mode and doctor mode with no surgeon both show a single day grouped by
            ' column.
            Return mode = ModeDay OrElse ByDoctorColumns
        End Get
    End Property

    Private Sub GetRange(target As Date, ByRef first As Date, ByRef last As Date)
        If DayLayout Then
            first = target.Date
            last = target.Date
        Else
            ' Moves back to the previous Saturday. For a Wednesday (3) the offset is (3-6+7) Mod 7
            ' = 4, so the range runs Saturday to Friday. A Saturday gives offset 0 and a Sunday
            ' gives 1.
            Dim offset As Integer = (CInt(target.DayOfWeek) - 6 + 7) Mod 7
            first = target.Date.AddDays(-offset)
            last = first.AddDays(6)
        End If
    End Sub

    Private Function TargetDate() As Date
        ' An empty date field falls back to today; any time part is dropped.
        Return If(DateField.EditValue Is Nothing, Date.Today, Convert.ToDateTime(DateField.EditValue, CultureInfo.InvariantCulture).Date)
    End Function

    Private Sub RefreshSchedule()
        If PreviewMode OrElse connectionString = "" Then Return
        Dim firstDay As Date, lastDay As Date
        GetRange(TargetDate(), firstDay, lastDay)
        Try
            ' Reminder path: read the single target booking, confirm its context is still current,
            ' then build a one-row room table so the day view has exactly one column.
            If ReminderTarget IsNot Nothing Then
                Dim target As DataTable = SilaReminderService.ReadOperationTarget(connectionString, ReminderTarget)
                If Not SilaReminderService.IsCurrentContext(connectionString, ReminderTarget.ContextKey) Then Throw New UnauthorizedAccessException("تغير سياق التذكير.")
                Dim roomTarget As New DataTable()
                roomTarget.Columns.Add("ItemID", GetType(Long)) : roomTarget.Columns.Add("ItemName", GetType(String))
                roomTarget.Rows.Add(CLng(target.Rows(0)("RoomItemID")), Convert.ToString(target.Rows(0)("RoomName")))
                BindReminderTarget(roomTarget, target)
                ' Marked read only after a successful bind; a failed mark keeps the view but
                ' explains in the guidance text.
                ReminderReadRecorded = SilaReminderService.MarkRead(connectionString, ReminderTarget)
                If Not ReminderReadRecorded Then Guidance.Text = "تم عرض الحجز، ولم تُثبت القراءة؛ أعد فتح التذكير للتحقق من حالته الحالية."
                Return
            End If
            Dim roomTable As DataTable = OperationScheduleService.ReadRooms(connectionString, userNo)
            Dim bookingTable As DataTable = OperationScheduleService.ReadRange(connectionString, firstDay, lastDay, userNo,
                If(mode = ModeDoctor, selectedDoctorNo, 0))
            BindSchedule(roomTable, bookingTable)
        Catch ex As Exception
            ' For a reminder view, a failure clears everything shown, so no stale or wrong booking
            ' stays selectable.
            If ReminderTarget IsNot Nothing Then
                ReminderReadRecorded = False
                bookings = Nothing : rooms = Nothing
                SchedulerControl1.SelectedAppointments.Clear()
                SchedulerStorage1.Appointments.Clear() : SchedulerStorage1.Resources.Clear()
                SchedulerControl1.Visible = False : EmptyState.Visible = True : EditButton.Enabled = False
            End If
            Guidance.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmOperationSchedule.RefreshSchedule", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>Fills the storage from the given room and booking tables according to the current
    ''' mode. Each appointment keeps the booking's IDNumber as a custom field; its location shows
    ''' the surgeon, the room, or "room | surgeon", depending on the mode.</summary>
    Friend Sub BindSchedule(roomTable As DataTable, bookingTable As DataTable)
        rooms = roomTable
        bookings = bookingTable
        Dim firstDay As Date, lastDay As Date
        ' Recomputed from the current date and mode so the loaded range matches the view set
        ' below.
        GetRange(TargetDate(), firstDay, lastDay)
        loadedFirst = firstDay
        loadedLast = lastDay

        binding = True
        ' One soft column colour is computed per bind, so it follows the theme that is active at
        ' that moment.
        Dim resourceColor As Color = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.PrimaryColor,
            If(VelratoWorkspaceThemeHelper.IsDarkTheme, 0.22F, 0.1F))
        SchedulerControl1.BeginUpdate()
        Try
            SchedulerStorage1.Resources.Clear()
            If mode = ModeDay Then
                For Each room As DataRow In rooms.Rows
                    SchedulerStorage1.Resources.Add(SchedulerStorage1.Resources.CreateResource(Convert.ToInt64(room("ItemID"), CultureInfo.InvariantCulture), Convert.ToString(room("ItemName"), CultureInfo.CurrentCulture), resourceColor))
                Next
            ElseIf ByDoctorColumns Then
                ' Columns are the distinct surgeons found in the bookings, in first-seen order.
                ' HashSet.Add returns False for a repeat, so each surgeon gets one column. A
                ' surgeon with no bookings gets none.
                Dim doctors As New HashSet(Of Long)
                For Each booking As DataRow In bookings.Rows
                    Dim doctorNo As Long = Convert.ToInt64(booking("SurgeonDocNo"), CultureInfo.InvariantCulture)
                    If doctors.Add(doctorNo) Then SchedulerStorage1.Resources.Add(SchedulerStorage1.Resources.CreateResource(doctorNo, Convert.ToString(booking("SurgeonName"), CultureInfo.CurrentCulture), resourceColor))
                Next
            End If

            SchedulerStorage1.Appointments.Clear()
            For Each booking As DataRow In bookings.Rows
                Dim scheduleDate As Date = Convert.ToDateTime(booking("ScheduleDate"), CultureInfo.InvariantCulture).Date
                ' Start and end are the booking date at midnight plus TimeFrom and TimeTo, so a
                ' TimeFrom of 09:30 starts at 09:30 on that day.
                Dim appointment As Appointment = SchedulerStorage1.CreateAppointment(AppointmentType.Normal,
                    scheduleDate.Add(CType(booking("TimeFrom"), TimeSpan)),
                    scheduleDate.Add(CType(booking("TimeTo"), TimeSpan)))
                Dim procedure As String = Convert.ToString(booking("ProcedureName"), CultureInfo.CurrentCulture)
                Dim sickName As String = Convert.ToString(booking("SickName"), CultureInfo.CurrentCulture)
                Dim roomName As String = Convert.ToString(booking("RoomName"), CultureInfo.CurrentCulture)
                Dim doctorName As String = Convert.ToString(booking("SurgeonName"), CultureInfo.CurrentCulture)
                appointment.Subject = procedure & " — " & sickName
                ' The location shows whatever is not already the column: the surgeon in day mode,
                ' the room in surgeon columns, and both when nothing is grouped.
                appointment.Location = If(mode = ModeDay, doctorName, If(ByDoctorColumns, roomName, roomName & " | " & doctorName))
                appointment.Description = Convert.ToString(booking("TeamText"), CultureInfo.CurrentCulture)
                appointment.LabelKey = StatusLabelId(Convert.ToString(booking("Status"), CultureInfo.InvariantCulture))
                ' ResourceId is set only in the grouped layouts; in the week views the resources
                ' were cleared and appointments stay ungrouped.
                If mode = ModeDay Then appointment.ResourceId = Convert.ToInt64(booking("RoomItemID"), CultureInfo.InvariantCulture)
                If ByDoctorColumns Then appointment.ResourceId = Convert.ToInt64(booking("SurgeonDocNo"), CultureInfo.InvariantCulture)
                ' BookingIdOf reads this field back, so selection, double-click and the menu can
                ' find the data row.
                CType(appointment, IPersistentObject).CustomFields("IDNumber") = Convert.ToInt64(booking("IDNumber"), CultureInfo.InvariantCulture)
                SchedulerStorage1.Appointments.Add(appointment)
            Next

            SchedulerControl1.GroupType = If(DayLayout, SchedulerGroupType.Resource, SchedulerGroupType.None)
            SchedulerControl1.ActiveViewType = If(DayLayout, SchedulerViewType.Day, SchedulerViewType.FullWeek)
            ' Setting Start raises VisibleIntervalChanged, which the binding flag makes
            ' VisibleIntervalMoved ignore.
            SchedulerControl1.Start = firstDay
            SchedulerControl1.Views.DayView.TopRowTime = TimeSpan.FromHours(7)
            SchedulerControl1.Views.FullWeekView.TopRowTime = TimeSpan.FromHours(7)
        Finally
            ' EndUpdate and clearing the flag run even when a row fails to convert, so the control
            ' is not left frozen and later date changes still reload.
            SchedulerControl1.EndUpdate()
            binding = False
        End Try

        ' The empty placeholder replaces the scheduler only in day mode with no rooms. Other modes
        ' still show bookings, but New stays disabled without rooms.
        Dim showEmpty As Boolean = (mode = ModeDay AndAlso rooms.Rows.Count = 0)
        EmptyState.Visible = showEmpty
        SchedulerControl1.Visible = Not showEmpty
        NewButton.Enabled = editable AndAlso rooms.Rows.Count > 0
        DayButton.Checked = (mode = ModeDay)
        WeekButton.Checked = (mode = ModeWeek)
        DoctorButton.Checked = (mode = ModeDoctor)
        Dim count As Integer = bookings.Rows.Count
        Dim countText As String = If(count = 0, "لا توجد حجوزات", count.ToString(CultureInfo.CurrentCulture) & " حجز")
        ' Select Case True takes the first true case, so the no-rooms message wins over the
        ' day-mode count.
        Select Case True
            Case showEmpty
                Guidance.Text = "عرّف غرف العمليات أولاً ثم ارجع إلى الجدول."
            Case mode = ModeDay
                Guidance.Text = countText & If(editable, " — انقر مرتين على وقت فارغ لحجز جديد، أو على الحجز لفتحه.", " — انقر مرتين على الحجز لعرض تفاصيله.")
            Case ByDoctorColumns
                Guidance.Text = countText & " — كل جراح في عمود مستقل لهذا اليوم."
            Case mode = ModeDoctor
                Guidance.Text = countText & " لـ " & DoctorField.Text & " من السبت إلى الجمعة."
            Case Else
                Guidance.Text = countText & " من السبت إلى الجمعة."
        End Select
        Guidance.ToolTip = Guidance.Text
    End Sub

    Private Sub BindReminderTarget(roomTable As DataTable, target As DataTable)
        ReminderReadRecorded = False
        ' Exactly one row must come back, and its IDNumber must match the reminder's SourceID for
        ' the expected source kind and action; otherwise nothing is bound.
        If ReminderTarget Is Nothing OrElse ReminderTarget.SourceKind <> "OperationSchedule" OrElse ReminderTarget.ActionType <> "operation" OrElse ReminderTarget.SourceID <= 0 OrElse target Is Nothing OrElse target.Rows.Count <> 1 OrElse Convert.ToInt64(target.Rows(0)("IDNumber"), CultureInfo.InvariantCulture) <> ReminderTarget.SourceID Then Throw New DataException("لم يُربط حجز العملية المطلوب.")
        editable = False : mode = ModeDay : selectedDoctorNo = 0
        binding = True
        Try
            ' Set under the binding flag so DateChanged does not call RefreshSchedule and re-enter
            ' the reminder path.
            DateField.EditValue = Convert.ToDateTime(target.Rows(0)("ScheduleDate"), CultureInfo.InvariantCulture).Date
        Finally
            binding = False
        End Try
        For Each ordinaryControl As System.Windows.Forms.Control In New System.Windows.Forms.Control() {PrevButton, NextButton, TodayButton, DateField, DayButton, WeekButton, DoctorButton, DoctorField, NewButton}
            ordinaryControl.Enabled = False
        Next
        NewButton.Visible = False
        ' Day mode was forced above, so the one room from the caller becomes the only column.
        BindSchedule(roomTable, target)
        EditButton.Enabled = True
        SchedulerControl1.SelectedAppointments.Clear()
        ' Items(0) exists because the check above required exactly one booking row.
        SchedulerControl1.SelectedAppointments.Add(SchedulerStorage1.Appointments.Items(0))
        ' Scrolls the view to the booking's start time, overriding the 07:00 that BindSchedule
        ' set.
        SchedulerControl1.Views.DayView.TopRowTime = CType(target.Rows(0)("TimeFrom"), TimeSpan)
    End Sub

    Private Sub ChangeMode(sender As Object, e As EventArgs) Handles DayButton.Click, WeekButton.Click, DoctorButton.Click
        Dim requested As String = If(sender Is WeekButton, ModeWeek, If(sender Is DoctorButton, ModeDoctor, ModeDay))
        ' Clicking the active mode's button again reloads nothing and only re-asserts all three
        ' checked states.
        If requested = mode Then
            DayButton.Checked = mode = ModeDay
            WeekButton.Checked = mode = ModeWeek
            DoctorButton.Checked = mode = ModeDoctor
            Return
        End If
        mode = requested : RefreshSchedule()
    End Sub

    Private Sub DateChanged(sender As Object, e As EventArgs) Handles DateField.EditValueChanged
        ' Every user date change reloads. MoveDate and VisibleIntervalMoved also work only by
        ' setting DateField and letting this handler run.
        If Not binding Then RefreshSchedule()
    End Sub

    Private Sub MoveDate(sender As Object, e As EventArgs) Handles PrevButton.Click, NextButton.Click, TodayButton.Click
        If sender Is TodayButton Then
            DateField.EditValue = Date.Today
        Else
            ' Prev and Next move one day in the day layouts and one week otherwise, matching the
            ' span of GetRange.
            Dim step_ As Integer = If(DayLayout, 1, 7)
            DateField.EditValue = TargetDate().AddDays(If(sender Is PrevButton, -step_, step_))
        End If
    End Sub

    Private Sub VisibleIntervalMoved(sender As Object, e As EventArgs) Handles SchedulerControl1.VisibleIntervalChanged
        If binding OrElse PreviewMode Then Return
        Dim visibleDay As Date = SchedulerControl1.Start.Date
        ' Reloads only once the visible start leaves the loaded span. Scrolling inside a loaded
        ' week does not query again.
        If visibleDay < loadedFirst OrElse visibleDay > loadedLast Then DateField.EditValue = visibleDay
    End Sub

    Private Sub PickDoctor(sender As Object, e As ButtonPressedEventArgs) Handles DoctorField.ButtonClick
        ' The delete button clears the surgeon. Only doctor mode depends on the pick, so only that
        ' mode reloads.
        If e.Button.Kind = ButtonPredefines.Delete Then
            selectedDoctorNo = 0 : DoctorField.Text = ""
            If mode = ModeDoctor Then RefreshSchedule()
            Return
        End If
        Using search As New FrmSearch()
            search.Query = "SELECT DocNo AS i,DocNo AS no,DocName AS name FROM dbo.TblDoctor WHERE ISNULL(Del,0)<>1"
            search.ShowDialog(Me)
            ' A cancelled search returns no positive number and leaves mode and surgeon unchanged;
            ' a pick always switches to doctor mode.
            If search.ReturnedNo > 0 Then
                selectedDoctorNo = search.ReturnedNo
                DoctorField.Text = search.ReturnedName
                mode = ModeDoctor
                RefreshSchedule()
            End If
        End Using
    End Sub

    Private Sub RefreshClick(sender As Object, e As EventArgs) Handles RefreshButton.Click
        RefreshSchedule()
    End Sub

    Private Sub NewClick(sender As Object, e As EventArgs) Handles NewButton.Click
        If Not editable Then Return
        ' Defaults to 08:00 on the shown date. A selected interval replaces it only when it starts
        ' after midnight, so an all-day selection keeps 08:00.
        Dim start As Date = TargetDate().AddHours(8)
        Dim roomId As Long = 0
        If SchedulerControl1.SelectedInterval IsNot Nothing AndAlso SchedulerControl1.SelectedInterval.Start.TimeOfDay > TimeSpan.Zero Then start = SchedulerControl1.SelectedInterval.Start
        If mode = ModeDay AndAlso SchedulerControl1.SelectedResource IsNot Nothing Then roomId = ResourceNumber(SchedulerControl1.SelectedResource)
        ' The surgeon comes from the selected column in surgeon-column mode; otherwise it is the
        ' picked surgeon, or 0 when none is picked.
        NewBookingAt(start, roomId, If(ByDoctorColumns AndAlso SchedulerControl1.SelectedResource IsNot Nothing, ResourceNumber(SchedulerControl1.SelectedResource), selectedDoctorNo))
    End Sub

    Private Shared Function ResourceNumber(resource As Resource) As Long
        If resource Is Nothing OrElse resource.Id Is Nothing Then Return 0
        ' Resource ids are parsed back from their text form; a missing or non-numeric id gives 0,
        ' which callers pass on as no room or surgeon.
        Dim value As Long : Return If(Long.TryParse(Convert.ToString(resource.Id, CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, value), value, 0)
    End Function

    ''' <summary>Shared by the toolbar button, the double-click and the right-click menu: opens the
    ''' booking editor prefilled with the chosen slot; the editor does the save.</summary>
    Private Sub NewBookingAt(start As Date, roomItemId As Long, surgeonDocNo As Long)
        If Not editable Then Return
        ' Rounds down to the half hour and drops seconds, so 14:47 becomes 14:30 to 15:30.
        Dim fromTime As New TimeSpan(start.Hour, If(start.Minute >= 30, 30, 0), 0)
        Dim toTime As TimeSpan = fromTime.Add(TimeSpan.FromHours(1))
        ' Keeps the slot within the day: a 23:40 start gives 23:30, and the end is clamped from
        ' 24:30 to 23:59.
        If toTime > New TimeSpan(23, 59, 0) Then toTime = New TimeSpan(23, 59, 0)
        OpenEditor(New OperationScheduleBooking With {.ScheduleDate = start.Date, .TimeFrom = fromTime, .TimeTo = toTime, .RoomItemID = roomItemId, .SurgeonDocNo = surgeonDocNo})
    End Sub

    Private Sub EditClick(sender As Object, e As EventArgs) Handles EditButton.Click
        Dim id As Long = SelectedBookingId()
        ' Needs exactly one selected booking; zero or several selections show this hint instead.
        If id <= 0 Then XtraMessageBox.Show(Me, "حدد حجزاً في الجدول أولاً.", "جدول العمليات", MessageBoxButtons.OK, MessageBoxIcon.Information) : Return
        OpenBooking(id)
    End Sub

    Private Sub SchedulerKeyDown(sender As Object, e As KeyEventArgs) Handles SchedulerControl1.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        Dim id As Long = SelectedBookingId()
        ' Enter is marked handled only when it opens a booking, so otherwise the scheduler still
        ' receives it.
        If id <= 0 Then Return
        e.Handled = True
        OpenBooking(id)
    End Sub

    Private Sub ScheduleKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F5 Then e.Handled = True : RefreshSchedule()
    End Sub

    Private Function SelectedBookingId() As Long
        ' Several selected appointments count as none, so actions never guess which one is meant.
        Return If(SchedulerControl1.SelectedAppointments.Count = 1, BookingIdOf(SchedulerControl1.SelectedAppointments(0)), 0)
    End Function

    Private Shared Function BookingIdOf(appointment As Appointment) As Long
        If appointment Is Nothing Then Return 0
        Dim value As Object = CType(appointment, IPersistentObject).CustomFields("IDNumber")
        ' An appointment without the custom field, or with DBNull, gives 0, which every caller
        ' treats as no booking.
        Return If(value Is Nothing OrElse IsDBNull(value), 0, Convert.ToInt64(value, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>The storage is only a view of the bookings; the DevExpress appointment form is
    ''' suppressed, and double-clicking a booking or an empty cell opens the booking editor instead.</summary>
    Private Sub SuppressDefaultForm(sender As Object, e As AppointmentFormEventArgs) Handles SchedulerControl1.EditAppointmentFormShowing
        e.Handled = True
    End Sub

    Private Sub SuppressDefaultMenu(sender As Object, e As PopupMenuShowingEventArgs) Handles SchedulerControl1.PopupMenuShowing
        ' Hides the scheduler's own menu; SchedulerMouseUp shows StatusMenu instead.
        e.Menu.Visible = False
    End Sub

    Private Sub SchedulerDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles SchedulerControl1.MouseDoubleClick
        If e.Button <> Windows.Forms.MouseButtons.Left Then Return
        Try
            Dim hit As SchedulerHitInfo = SchedulerControl1.ActiveView.ViewInfo.CalcHitInfo(e.Location, False)
            If CLng(hit.HitTest) = 1024L Then
                Dim appointmentView As AppointmentViewInfo = TryCast(hit.ViewInfo, AppointmentViewInfo)
                ' A hit whose view info is an appointment opens that booking; a non-appointment
                ' view info here is ignored.
                If appointmentView IsNot Nothing Then OpenBooking(BookingIdOf(appointmentView.Appointment))
            ElseIf hit.HitTest = SchedulerHitTest.Cell AndAlso editable Then
                Dim interval As SelectableIntervalViewInfo = hit.ViewInfo
                If interval Is Nothing Then Return
                Dim resourceId As Long = ResourceNumber(interval.Resource)
                ' The column id counts as a room only in day mode and as a surgeon only in
                ' surgeon-column mode.
                NewBookingAt(interval.Interval.Start, If(mode = ModeDay, resourceId, 0), If(ByDoctorColumns, resourceId, selectedDoctorNo))
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmOperationSchedule.SchedulerDoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>A right click also selects; the menu options are filtered by the clicked item, the
    ''' selected booking's status, and the current permissions.</summary>
    Private Sub SchedulerMouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles SchedulerControl1.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Right Then Return
        Dim hit As SchedulerHitInfo = SchedulerControl1.ActiveView.ViewInfo.CalcHitInfo(e.Location, False)
        ' Cleared before each hit test so a later menu click cannot act on the previous
        ' right-click's booking or slot.
        menuBookingId = 0 : menuSlotResource = Nothing
        If CLng(hit.HitTest) = 1024L Then
            Dim appointmentView As AppointmentViewInfo = TryCast(hit.ViewInfo, AppointmentViewInfo)
            If appointmentView Is Nothing Then Return
            menuBookingId = BookingIdOf(appointmentView.Appointment)
            Dim row As DataRow = BookingRow(menuBookingId)
            ' An appointment whose id no longer has exactly one loaded row gets no menu.
            If row Is Nothing Then Return
            Dim status As String = Convert.ToString(row("Status"), CultureInfo.InvariantCulture)
            MenuOpen.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            MenuNewHere.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            ' Stage commands are hidden, not disabled, for read-only users; Open stays available.
            For Each stageItem As DevExpress.XtraBars.BarButtonItem In New DevExpress.XtraBars.BarButtonItem() {MenuStartOperation, MenuDone, MenuCancel}
                stageItem.Visibility = If(editable, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
            Next
            ' Allowed moves: PLANNED to IN_PROGRESS, IN_PROGRESS to DONE, and either to CANCELLED.
            ' DONE and CANCELLED bookings get none.
            MenuStartOperation.Enabled = status = "PLANNED"
            MenuDone.Enabled = status = "IN_PROGRESS"
            MenuCancel.Enabled = status = "PLANNED" OrElse status = "IN_PROGRESS"
        ElseIf hit.HitTest = SchedulerHitTest.Cell AndAlso editable Then
            Dim interval As SelectableIntervalViewInfo = hit.ViewInfo
            If interval Is Nothing Then Return
            menuSlotStart = interval.Interval.Start : menuSlotResource = interval.Resource
            MenuNewHere.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            For Each commandItem As DevExpress.XtraBars.BarButtonItem In New DevExpress.XtraBars.BarButtonItem() {MenuOpen, MenuStartOperation, MenuDone, MenuCancel}
                commandItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            Next
        Else
            ' Clicks on anything other than a booking or, for editable users, an empty cell, show
            ' no menu.
            Return
        End If
        StatusMenu.ShowPopup(SchedulerControl1.PointToScreen(e.Location))
    End Sub

    Private Sub MenuClicked(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles MenuOpen.ItemClick, MenuNewHere.ItemClick, MenuStartOperation.ItemClick, MenuDone.ItemClick, MenuCancel.ItemClick
        ' In a reminder view only Open is honoured, whatever the menu shows.
        If ReminderTarget IsNot Nothing AndAlso e.Item IsNot MenuOpen Then Return
        If e.Item Is MenuNewHere Then
            Dim roomId As Long = ResourceNumber(TryCast(menuSlotResource, Resource))
            NewBookingAt(menuSlotStart, If(mode = ModeDay, roomId, 0), If(ByDoctorColumns, roomId, selectedDoctorNo))
            Return
        End If
        If menuBookingId <= 0 Then Return
        If e.Item Is MenuOpen Then OpenBooking(menuBookingId) : Return
        Dim newStatus As String = If(e.Item Is MenuStartOperation, "IN_PROGRESS", If(e.Item Is MenuDone, "DONE", "CANCELLED"))
        ' Cancelling asks first, with No as the default button; the other status changes go
        ' straight to the save.
        If newStatus = "CANCELLED" AndAlso XtraMessageBox.Show(Me, "هل تريد إلغاء هذا الحجز؟", "إلغاء الحجز", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
        Dim row As DataRow = BookingRow(menuBookingId)
        If row IsNot Nothing Then
            Try
                Dim updated As OperationScheduleBooking = BookingFromRow(row)
                updated.Status = newStatus
                ' The save runs on a copy built from the loaded row, so the grid data changes only
                ' through the reload after a positive result.
                If FrmOperationBooking.SaveWithConfirmation(Me, connectionString, updated, userNo, actingDocNo) > 0 Then RefreshSchedule()
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmOperationSchedule.MenuClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End Try
        End If
    End Sub

    Private Function BookingRow(id As Long) As DataRow
        If bookings Is Nothing OrElse id <= 0 Then Return Nothing
        ' The id is formatted with the invariant culture, so the filter is plain digits. The
        ' result is Nothing unless exactly one row matches.
        Dim rows() As DataRow = bookings.Select("IDNumber=" & id.ToString(CultureInfo.InvariantCulture))
        Return If(rows.Length = 1, rows(0), Nothing)
    End Function

    ''' <summary>Converts a table row into a booking-model copy.</summary>
    Private Shared Function BookingFromRow(row As DataRow) As OperationScheduleBooking
        ' ScheduleDate is copied as stored, time included; the TimeFrom and TimeTo columns must
        ' hold TimeSpan values for the casts to succeed.
        Return New OperationScheduleBooking With {
            .IDNumber = Convert.ToInt64(row("IDNumber"), CultureInfo.InvariantCulture), .ScheduleDate = Convert.ToDateTime(row("ScheduleDate"), CultureInfo.InvariantCulture),
            .TimeFrom = CType(row("TimeFrom"), TimeSpan), .TimeTo = CType(row("TimeTo"), TimeSpan),
            .RoomItemID = Convert.ToInt64(row("RoomItemID"), CultureInfo.InvariantCulture), .SickNo = Convert.ToInt64(row("SickNo"), CultureInfo.InvariantCulture),
            .ProcedureName = Convert.ToString(row("ProcedureName"), CultureInfo.CurrentCulture),
            .SurgeonDocNo = Convert.ToInt64(row("SurgeonDocNo"), CultureInfo.InvariantCulture), .TeamText = Convert.ToString(row("TeamText"), CultureInfo.CurrentCulture),
            .Status = Convert.ToString(row("Status"), CultureInfo.InvariantCulture)}
    End Function

    Private Sub OpenBooking(id As Long)
        If ReminderTarget IsNot Nothing Then
            ' A reminder view opens only its own booking and re-reads it first, which also records
            ' the read again.
            If id <> ReminderTarget.SourceID Then Return
            RefreshSchedule()
        End If : Dim row As DataRow = BookingRow(id) : If row Is Nothing Then Return
        ' Read-only users get a details message built from the row, including its StatusArabic
        ' column, instead of the editor.
        If Not editable Then
            XtraMessageBox.Show(Me, Convert.ToString(row("ProcedureName"), CultureInfo.CurrentCulture) & Environment.NewLine &
                Convert.ToString(row("SickName"), CultureInfo.CurrentCulture) & " — " & Convert.ToString(row("SurgeonName"), CultureInfo.CurrentCulture) &
                Environment.NewLine & Convert.ToString(row("RoomName"), CultureInfo.CurrentCulture) & " — " & Convert.ToString(row("StatusArabic"), CultureInfo.CurrentCulture),
                "تفاصيل الحجز", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        OpenEditor(BookingFromRow(row))
    End Sub

    Private Sub OpenEditor(draft As OperationScheduleBooking)
        ' Preview and reminder views never open the editor, so no save can start from them.
        If PreviewMode OrElse ReminderTarget IsNot Nothing Then Return
        Using editor As New FrmOperationBooking()
            editor.ConnectionString = connectionString : editor.ActingUserNo = userNo : editor.ActingDocNo = actingDocNo : editor.Booking = draft
            ' Only an OK result from the editor reloads; a cancelled editor leaves the view as it
            ' was.
            If editor.ShowDialog(Me) = DialogResult.OK Then RefreshSchedule()
        End Using
    End Sub
End Class
