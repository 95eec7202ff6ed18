''' <summary>Scheduled religious event used by the background notification pipeline.</summary>
Public NotInheritable Class SilaReligiousScheduledEvent
    ''' <summary>
    ''' Built from the event type, the trimmed lower-case city code (content events have none), the
    ''' date as yyyy-MM-dd and an item key, joined by "|". It breaks ordinal ties when two events
    ''' share the same OccursAt.
    ''' </summary>
    Public Property EventId As String
    Public Property EventType As String
    Public Property OccursAt As DateTimeOffset
    Public Property TitleAr As String
    ''' <summary>
    ''' Compared against the keys of state.DeliveredEvents and passed to TryMarkDeliveredEvent.
    ''' Prayer, reminder and occasion keys come from BuildDeviceEventKey; content keys come from
    ''' BuildUserContentEventKey, which includes the user id.
    ''' </summary>
    Public Property DeduplicationKey As String
    ''' <summary>
    ''' Events with False stay in the built list, but SelectDueEvent, ShouldDeliverTimerEvent and
    ''' the next-timer choice in Reschedule all skip them.
    ''' </summary>
    Public Property CanNotify As Boolean
    ''' <summary>
    ''' Set to True only for daily content events, whose deduplication key is per user rather than
    ''' per device.
    ''' </summary>
    Public Property IsUserScoped As Boolean
End Class

''' <summary>Pure scheduling service for religious events; it never reads external clocks, files, or sockets.</summary>
Public NotInheritable Class SilaReligiousSchedulePlanner
    ''' <summary>
    ''' Fixed +2 hours with no daylight-saving adjustment. Every day boundary and wall-clock time in
    ''' the planner uses it; for example, 23:30 UTC becomes 01:30 on the next local day, so that
    ''' next day is the first one walked.
    ''' </summary>
    Private Shared ReadOnly LibyaOffset As TimeSpan = TimeSpan.FromHours(2)

    ''' <summary>
    ''' The class has only Shared members and cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Builds eligible religious events between the requested Libya-time boundaries.</summary>
    Public Shared Function BuildEvents(package As SilaReligiousPackage,
                                      cityCode As String,
                                      rangeStart As DateTimeOffset,
                                      rangeEnd As DateTimeOffset,
                                      userId As Integer,
                                      preferences As VelratoReligiousNotificationPreferences) As List(Of SilaReligiousScheduledEvent)
        Dim result As New List(Of SilaReligiousScheduledEvent)()
        ' Missing input returns an empty list rather than Nothing, so callers can always enumerate
        ' the result.
        If package Is Nothing OrElse preferences Is Nothing OrElse String.IsNullOrWhiteSpace(cityCode) Then
            Return result
        End If
        ' An empty or inverted range yields no events.
        If rangeEnd <= rangeStart Then
            Return result
        End If
        ' Local dates are taken at +2, so a range crossing local midnight walks both days. Each
        ' adder then checks its own timestamps against the half-open range [rangeStart, rangeEnd),
        ' so days at the range edges contribute only the events that fall inside it.
        Dim firstDate = rangeStart.ToOffset(LibyaOffset).Date
        Dim lastDate = rangeEnd.ToOffset(LibyaOffset).Date
        Dim dayCursor = firstDate
        While dayCursor <= lastDate
            ' A day with no calendar entry for the city is skipped entirely, including content and
            ' occasions, even though those two adders do not read calendarDay.
            Dim calendarDay = package.FindDay(cityCode, dayCursor)
            If calendarDay IsNot Nothing Then
                If preferences.PrayerNotifications Then
                    AddPrayerEvents(result, cityCode, calendarDay, rangeStart, rangeEnd)
                End If
                ' Reminders are resolved from calendarDay.GregorianDate, while content and
                ' occasions use dayCursor.
                AddAdvanceReminders(result, package, cityCode, calendarDay.GregorianDate, rangeStart, rangeEnd, preferences)
                AddDailyContent(result, package, userId, dayCursor, rangeStart, rangeEnd, preferences)
                AddOccasions(result, package, cityCode, dayCursor, rangeStart, rangeEnd, preferences)
            End If
            dayCursor = dayCursor.AddDays(1)
        End While
        ' Sorting by time and then by ordinal EventId keeps the output order deterministic when
        ' events share a timestamp.
        Return result.OrderBy(Function(item) item.OccursAt).ThenBy(Function(item) item.EventId, StringComparer.Ordinal).ToList()
    End Function

    ''' <summary>Filters out events already delivered for the same user/day/item.</summary>
    Public Shared Function RemoveDelivered(events As IEnumerable(Of SilaReligiousScheduledEvent),
                                           state As VelratoReligiousDeviceState) As List(Of SilaReligiousScheduledEvent)
        ' No input gives an empty list; a missing state or dictionary returns every event
        ' unfiltered.
        If events Is Nothing Then Return New List(Of SilaReligiousScheduledEvent)()
        If state Is Nothing OrElse state.DeliveredEvents Is Nothing Then Return events.ToList()
        ' Matching uses the dictionary's own key comparer on DeduplicationKey.
        Return events.Where(Function(item) Not state.DeliveredEvents.ContainsKey(item.DeduplicationKey)).ToList()
    End Function

    ''' <summary>Selects the most recent event that qualifies for the resume grace window.</summary>
    Public Shared Function SelectDueEvent(events As IEnumerable(Of SilaReligiousScheduledEvent),
                                          nowValue As DateTimeOffset,
                                          resumeGrace As TimeSpan) As SilaReligiousScheduledEvent
        ' A negative grace period returns Nothing, so no event is ever due.
        If events Is Nothing OrElse resumeGrace < TimeSpan.Zero Then Return Nothing
        ' The window is inclusive at both ends. With now at 12:00 and a 5-minute grace, events
        ' from 11:55:00 through 12:00:00 qualify; the latest one wins.
        Dim graceStart = nowValue.Subtract(resumeGrace)
        Return events _
            .Where(Function(item) item IsNot Nothing AndAlso item.CanNotify AndAlso item.OccursAt >= graceStart AndAlso item.OccursAt <= nowValue) _
            .OrderByDescending(Function(item) item.OccursAt) _
            .FirstOrDefault()
    End Function

    ''' <summary>Tests whether the previously trusted mark indicates a suspicious backward clock move.</summary>
    Public Shared Function HasUnsafeClockRollback(state As VelratoReligiousDeviceState, nowUtc As DateTimeOffset) As Boolean
        ' Without a trusted mark no rollback can be detected, so the first run always passes.
        If state Is Nothing OrElse Not state.LastTrustedUtc.HasValue Then Return False
        ' Allows 2 minutes of backward drift, and both sides are compared in UTC so offsets do not
        ' matter. With a last trusted time of 10:00, a current time of 09:58:30 passes, while
        ' 09:57:59 counts as a rollback.
        Return nowUtc.ToUniversalTime() < state.LastTrustedUtc.Value.ToUniversalTime().Subtract(TimeSpan.FromMinutes(2))
    End Function

    ''' <summary>Determines whether a one-shot timer may deliver a specific scheduled event now.</summary>
    Public Shared Function ShouldDeliverTimerEvent(scheduledEvent As SilaReligiousScheduledEvent,
                                                   nowValue As DateTimeOffset,
                                                   resumeGrace As TimeSpan) As Boolean
        ' Events that are missing or cannot notify, or a negative grace period, always return
        ' False.
        If scheduledEvent Is Nothing OrElse Not scheduledEvent.CanNotify OrElse resumeGrace < TimeSpan.Zero Then Return False
        ' A positive delay means the timer fired late. For an event at 12:00 with a 5-minute
        ' grace, 12:03 delivers, 12:06 does not, and 11:59:59 (a negative delay) does not.
        Dim delay = nowValue.Subtract(scheduledEvent.OccursAt)
        Return delay >= TimeSpan.Zero AndAlso delay <= resumeGrace
    End Function

    ''' <summary>Adds enabled prayer-time events for the selected day.</summary>
    Private Shared Sub AddPrayerEvents(target As ICollection(Of SilaReligiousScheduledEvent),
                                       cityCode As String,
                                       day As SilaReligiousCalendarDay,
                                       rangeStart As DateTimeOffset,
                                       rangeEnd As DateTimeOffset)
        ' The five prayers are checked in a fixed order, and each time is read with
        ' day.Times.GetValue.
        Dim prayers = {SilaReligiousPrayerName.Fajr, SilaReligiousPrayerName.Dhuhr, SilaReligiousPrayerName.Asr, SilaReligiousPrayerName.Maghrib, SilaReligiousPrayerName.Isha}
        For Each prayer In prayers
            ' AtLibyaTime keeps only the hours, minutes and seconds of the time value, so days and
            ' fractional seconds are dropped.
            Dim occursAt = AtLibyaTime(day.GregorianDate, day.Times.GetValue(prayer))
            If occursAt >= rangeStart AndAlso occursAt < rangeEnd Then
                ' The lower-case enum name serves as the item key in both the EventId and the
                ' deduplication key.
                Dim prayerKey = prayer.ToString().ToLowerInvariant()
                Dim eventId = $"prayer|{cityCode.Trim().ToLowerInvariant()}|{day.GregorianDate:yyyy-MM-dd}|{prayerKey}"
                Dim title = "دخول وقت صلاة " & PrayerCaption(prayer)
                ' On Fridays, Dhuhr gets its own full title in place of the generic one. The
                ' weekday comes from the calendar day's Gregorian date.
                If prayer = SilaReligiousPrayerName.Dhuhr Then
                    If day.GregorianDate.DayOfWeek = DayOfWeek.Friday Then title = "دخول وقت الظهر يوم الجمعة"
                End If
                target.Add(New SilaReligiousScheduledEvent() With {
                    .EventId = eventId,
                    .EventType = "prayer",
                    .OccursAt = occursAt,
                    .TitleAr = title,
                    .DeduplicationKey = VelratoReligiousDeviceStateStore.BuildDeviceEventKey("prayer", cityCode, day.GregorianDate, prayerKey),
                    .CanNotify = True,
                    .IsUserScoped = False
                })
            End If
        Next
    End Sub

    ''' <summary>Adds advance-reminder events when occasion notifications are enabled.</summary>
    Private Shared Sub AddAdvanceReminders(target As ICollection(Of SilaReligiousScheduledEvent),
                                           package As SilaReligiousPackage,
                                           cityCode As String,
                                           sourceDate As Date,
                                           rangeStart As DateTimeOffset,
                                           rangeEnd As DateTimeOffset,
                                           preferences As VelratoReligiousNotificationPreferences)
        ' Nothing is added when occasion notifications are off. Reminders are found from the
        ' source date but keyed by reminder.TargetDate, so a reminder for a later date is emitted
        ' while walking an earlier day.
        If preferences.OccasionNotifications Then
            For Each reminder In SilaReligiousReminderResolver.ResolveForSourceDate(package, cityCode, sourceDate)
                If reminder.StartsAt >= rangeStart AndAlso reminder.StartsAt < rangeEnd Then
                    ' A RuleId prefix of "fasting-", matched case-insensitively, selects the
                    ' fasting type; every other rule becomes a generic advance reminder.
                    Dim type = If(reminder.RuleId.StartsWith("fasting-", StringComparison.OrdinalIgnoreCase),
                                  "fasting-reminder",
                                  "advance-reminder")
                    Dim eventId = $"{type}|{cityCode.Trim().ToLowerInvariant()}|{reminder.TargetDate:yyyy-MM-dd}|{reminder.RuleId.Trim().ToLowerInvariant()}"
                    target.Add(New SilaReligiousScheduledEvent() With {
                        .EventId = eventId,
                        .EventType = type,
                        .OccursAt = reminder.StartsAt,
                        .TitleAr = reminder.CaptionAr,
                        .DeduplicationKey = VelratoReligiousDeviceStateStore.BuildDeviceEventKey(type, cityCode, reminder.TargetDate, reminder.RuleId),
                        .CanNotify = reminder.CanNotify,
                        .IsUserScoped = False
                    })
                End If
            Next
        End If
    End Sub

    ''' <summary>Adds the daily content item for the selected day.</summary>
    Private Shared Sub AddDailyContent(target As ICollection(Of SilaReligiousScheduledEvent),
                                       package As SilaReligiousPackage,
                                       userId As Integer,
                                       dateValue As Date,
                                       rangeStart As DateTimeOffset,
                                       rangeEnd As DateTimeOffset,
                                       preferences As VelratoReligiousNotificationPreferences)
        ' A missing content item from SelectDailyContent adds nothing.
        If Not preferences.DailyContentNotifications Then Return
        Dim content = VelratoReligiousContentService.SelectDailyContent(package, dateValue)
        If content Is Nothing Then Return
        ' Daily content is fixed at 09:00 local time.
        Dim occursAt = AtLibyaTime(dateValue, New TimeSpan(9, 0, 0))
        If occursAt >= rangeStart AndAlso occursAt < rangeEnd Then
            target.Add(New SilaReligiousScheduledEvent() With {
                .EventId = $"content|{dateValue:yyyy-MM-dd}|{content.Id}",
                .EventType = "content",
                .OccursAt = occursAt,
                .TitleAr = content.TextAr,
                .DeduplicationKey = VelratoReligiousDeviceStateStore.BuildUserContentEventKey(userId, dateValue, content.Id),
                .CanNotify = True,
                .IsUserScoped = True
            })
        End If
    End Sub

    ''' <summary>Adds reminder/occasion events when occasion notifications are enabled.</summary>
    Private Shared Sub AddOccasions(target As ICollection(Of SilaReligiousScheduledEvent),
                                    package As SilaReligiousPackage,
                                    cityCode As String,
                                    dateValue As Date,
                                    rangeStart As DateTimeOffset,
                                    rangeEnd As DateTimeOffset,
                                    preferences As VelratoReligiousNotificationPreferences)
        If Not preferences.OccasionNotifications Then Return
        ' All occasions on a day share 09:05 local, five minutes after daily content.
        Dim occursAt = AtLibyaTime(dateValue, New TimeSpan(9, 5, 0))
        ' The range check runs once before ResolveOccasions, so a day whose 09:05 falls outside
        ' the range skips resolution entirely.
        If occursAt < rangeStart OrElse occursAt >= rangeEnd Then Return
        For Each occasion In VelratoReligiousContentService.ResolveOccasions(package, dateValue)
            Dim caption = occasion.CaptionAr
            ' Occasions with Expected status get an extra suffix appended to their caption.
            If occasion.Status = SilaReligiousHijriStatus.Expected Then caption &= " — متوقع، بانتظار الإعلان الرسمي"
            target.Add(New SilaReligiousScheduledEvent() With {
                .EventId = $"occasion|{cityCode.Trim().ToLowerInvariant()}|{dateValue:yyyy-MM-dd}|{occasion.Id}",
                .EventType = "occasion",
                .OccursAt = occursAt,
                .TitleAr = caption,
                .DeduplicationKey = VelratoReligiousDeviceStateStore.BuildDeviceEventKey("occasion", cityCode, dateValue, occasion.Id),
                .CanNotify = occasion.CanSendDefinitiveNotification,
                .IsUserScoped = False
            })
        Next
    End Sub

    ''' <summary>Creates a Libya-time timestamp.</summary>
    Private Shared Function AtLibyaTime(dateValue As Date, timeValue As TimeSpan) As DateTimeOffset
        ' Builds the wall-clock moment at +02:00. For example, 13:05:00 on a date becomes
        ' 13:05+02:00, which is 11:05 UTC.
        Return New DateTimeOffset(dateValue.Year, dateValue.Month, dateValue.Day, timeValue.Hours, timeValue.Minutes, timeValue.Seconds, LibyaOffset)
    End Function

    ''' <summary>Returns a localized prayer caption.</summary>
    Private Shared Function PrayerCaption(prayer As SilaReligiousPrayerName) As String
        Select Case prayer
            Case SilaReligiousPrayerName.Fajr : Return "الفجر"
            Case SilaReligiousPrayerName.Dhuhr : Return "الظهر"
            Case SilaReligiousPrayerName.Asr : Return "العصر"
            Case SilaReligiousPrayerName.Maghrib : Return "المغرب"
            Case SilaReligiousPrayerName.Isha : Return "العشاء"
            ' An unexpected enum value falls back to its name.
            Case Else : Return prayer.ToString()
        End Select
    End Function

End Class

''' <summary>Owns one-shot notification timers and postpones them after service interruptions.</summary>
Public NotInheritable Class SilaReligiousScheduleService
    Implements IDisposable

    Private ReadOnly _packageProvider As Func(Of SilaReligiousPackage)
    Private ReadOnly _stateStore As VelratoReligiousDeviceStateStore
    Private ReadOnly _notificationHandler As Action(Of SilaReligiousScheduledEvent)
    Private ReadOnly _utcNowProvider As Func(Of DateTimeOffset)
    ''' <summary>
    ''' Guards _timer, _running, the planning inputs and _lastError across Start, Stop, Reschedule
    ''' and timer callbacks.
    ''' </summary>
    Private ReadOnly _syncRoot As New Object()
    ''' <summary>
    ''' Holds at most one pending one-shot timer; each new one disposes the previous timer.
    ''' </summary>
    Private _timer As Threading.Timer
    ''' <summary>
    ''' When False, Reschedule returns after its state update and SetOneShotTimer creates no timer.
    ''' </summary>
    Private _running As Boolean
    Private _cityCode As String
    Private _userId As Integer
    Private _preferences As VelratoReligiousNotificationPreferences
    ''' <summary>
    ''' A non-empty value marks the rollback-suspended state; a successful planning pass clears it.
    ''' </summary>
    Private _lastError As String

    ''' <summary>
    ''' Raised outside the lock; an empty message signals that a previous warning has cleared.
    ''' </summary>
    Public Event DiagnosticChanged(message As String)

    ''' <summary>Creates a schedule service with testable notification and package abstractions.</summary>
    Public Sub New(packageProvider As Func(Of SilaReligiousPackage),
                   stateStore As VelratoReligiousDeviceStateStore,
                   notificationHandler As Action(Of SilaReligiousScheduledEvent),
                   utcNowProvider As Func(Of DateTimeOffset))
        If packageProvider Is Nothing Then Throw New ArgumentNullException(NameOf(packageProvider))
        If stateStore Is Nothing Then Throw New ArgumentNullException(NameOf(stateStore))
        If notificationHandler Is Nothing Then Throw New ArgumentNullException(NameOf(notificationHandler))
        _packageProvider = packageProvider
        _stateStore = stateStore
        _notificationHandler = notificationHandler
        ' Only the clock is optional and falls back to system UTC; the other dependencies throw on
        ' Nothing.
        _utcNowProvider = If(utcNowProvider, Function() DateTimeOffset.UtcNow)
    End Sub

    ''' <summary>Gets the latest non-sensitive diagnostic message.</summary>
    Public ReadOnly Property LastError As String
        Get
            SyncLock _syncRoot
                Return _lastError
            End SyncLock
        End Get
    End Property

    ''' <summary>Starts schedule planning and computes the first timer.</summary>
    Public Sub Start(userId As Integer, cityCode As String, preferences As VelratoReligiousNotificationPreferences)
        ' Settings are replaced under the lock, and Reschedule runs outside it because Reschedule
        ' takes the lock itself.
        SyncLock _syncRoot
            _userId = userId
            _cityCode = cityCode
            _preferences = preferences
            _running = True
        End SyncLock
        Reschedule("start")
    End Sub

    ''' <summary>Stops the timer and clears scheduling references.</summary>
    Public Sub [Stop]()
        SyncLock _syncRoot
            ' Clearing the flag stops later passes from arming a new timer.
            _running = False
            If _timer IsNot Nothing Then
                _timer.Dispose()
                _timer = Nothing
            End If
        End SyncLock
    End Sub

    ''' <summary>Recomputes pending events after a system event.</summary>
    Public Sub Reschedule(reason As String)
        ' The clock is read once, and every decision in this pass uses that value.
        Dim nowUtc = _utcNowProvider().ToUniversalTime()
        ' The rollback check runs against the stored mark before this pass advances it.
        Dim state = _stateStore.Load()

        ' Guard suspicious rollbacks in the operating-system clock.
        If SilaReligiousSchedulePlanner.HasUnsafeClockRollback(state, nowUtc) Then
            ' Timers are disposed but _running stays True. This class sets no further timer here,
            ' so planning resumes only when Reschedule or Start is called again.
            Dim warning = "تم إيقاف التنبيهات الدينية مؤقتاً. يرجى التحقق من تاريخ الجهاز ووقته."
            SyncLock _syncRoot
                _lastError = warning
                If _timer IsNot Nothing Then
                    _timer.Dispose()
                    _timer = Nothing
                End If
            End SyncLock
            RaiseEvent DiagnosticChanged(warning)
            Return
        End If

        ' Advances the trusted mark and prunes delivery records older than 45 days in one atomic
        ' update. The returned state then drives RemoveDelivered. This update runs even when the
        ' service is not running.
        state = _stateStore.UpdateAtomically(
        Sub(latest)
            latest.LastTrustedUtc = nowUtc
            VelratoReligiousDeviceStateStore.PruneDeliveredEvents(latest, nowUtc.AddDays(-45))
        End Sub)

        Dim cityCode As String
        Dim preferences As VelratoReligiousNotificationPreferences
        Dim userId As Integer
        Dim wasInError As Boolean
        ' Snapshots the inputs under the lock so planning can run without holding it.
        SyncLock _syncRoot
            If Not _running Then Return
            cityCode = _cityCode
            preferences = _preferences
            userId = _userId
            ' The diagnostic is cleared on every trusted pass, but listeners are told only on the
            ' change from error to clear.
            wasInError = Not String.IsNullOrWhiteSpace(_lastError)
            _lastError = String.Empty
        End SyncLock
        If wasInError Then RaiseEvent DiagnosticChanged(String.Empty)

        If preferences Is Nothing OrElse String.IsNullOrWhiteSpace(cityCode) Then Return

        ' Uses the same +2 offset as the planner, so comparisons with OccursAt line up.
        Dim nowLibya = nowUtc.ToOffset(TimeSpan.FromHours(2))
        ' The window runs from 5 minutes back to 8 days ahead. The lookback matches the grace
        ' period, so events missed during a short interruption are rebuilt and can still be
        ' selected as due.
        Dim events = SilaReligiousSchedulePlanner.BuildEvents(_packageProvider(), cityCode, nowLibya.Subtract(TimeSpan.FromMinutes(5)), nowLibya.AddDays(8), userId, preferences)
        events = SilaReligiousSchedulePlanner.RemoveDelivered(events, state)

        ' A due event is delivered at once, and DeliverAndReschedule then recomputes the following
        ' timer.
        Dim dueEvent = SilaReligiousSchedulePlanner.SelectDueEvent(events, nowLibya, TimeSpan.FromMinutes(5))
        If dueEvent IsNot Nothing Then
            DeliverAndReschedule(dueEvent)
            Return
        End If

        ' Only strictly future events are taken here, because events at exactly now were already
        ' handled as due.
        Dim nextEvent = events.Where(Function(item) item.CanNotify AndAlso item.OccursAt > nowLibya).OrderBy(Function(item) item.OccursAt).FirstOrDefault()
        If nextEvent Is Nothing Then
            ' Re-check even when no event is available, so package and preference updates take effect.
            SetOneShotTimer(TimeSpan.FromHours(12), Nothing)
            Return
        End If
        ' For example, with the next event at 13:00 and now at 12:40, the timer is armed for 20
        ' minutes.
        SetOneShotTimer(nextEvent.OccursAt.Subtract(nowLibya), nextEvent)
    End Sub

    ''' <summary>Sets a one-shot timer for the next event.</summary>
    Private Sub SetOneShotTimer(dueTime As TimeSpan, scheduledEvent As SilaReligiousScheduledEvent)
        ' Negative delays are clamped to zero so the timer fires immediately.
        If dueTime < TimeSpan.Zero Then dueTime = TimeSpan.Zero
        SyncLock _syncRoot
            ' A stopped service arms nothing, even if Reschedule was already in progress.
            If Not _running Then Return
            If _timer IsNot Nothing Then _timer.Dispose()
            ' Revalidates the event before delivery to avoid duplicates after resume events.
            _timer = New Threading.Timer(
                Sub(state)
                    Dim timerEvent = TryCast(state, SilaReligiousScheduledEvent)
                    If timerEvent Is Nothing Then
                        Reschedule("idle-check")
                        Return
                    End If
                    ' Rechecked with a fresh clock because the callback can fire late, for example
                    ' after a sleep. An event more than 5 minutes late is skipped, and the
                    ' schedule is recomputed.
                    If SilaReligiousSchedulePlanner.ShouldDeliverTimerEvent(timerEvent, _utcNowProvider().ToOffset(TimeSpan.FromHours(2)), TimeSpan.FromMinutes(5)) Then
                        DeliverAndReschedule(timerEvent)
                        Return
                    End If
                    Reschedule("stale-event-skipped")
                End Sub, scheduledEvent, dueTime, Threading.Timeout.InfiniteTimeSpan)
        End SyncLock
    End Sub

    ''' <summary>Persists delivery before invoking the notification handler.</summary>
    Private Sub DeliverAndReschedule(scheduledEvent As SilaReligiousScheduledEvent)
        Try
            ' Recording the key before calling the handler means a handler failure or crash cannot
            ' cause the same event to be shown again. A False result means the key was already
            ' recorded.
            Dim isNew = _stateStore.TryMarkDeliveredEvent(scheduledEvent.DeduplicationKey, _utcNowProvider().ToUniversalTime())
            If Not isNew Then
                Reschedule("duplicate-suppressed")
                Return
            End If
            Try
                _notificationHandler(scheduledEvent)
            Catch ex As Exception
                ' A failing handler must not escape a timer callback; the key is already recorded.
            End Try
        Finally
            ' Runs on every path, including exceptions from the store, which still propagate after
            ' the reschedule.
            Reschedule("event-delivered")
        End Try
    End Sub

    ''' <summary>Releases the timer.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stop checks for Nothing before disposing, so repeated Dispose calls are harmless.
        [Stop]()
    End Sub
End Class
