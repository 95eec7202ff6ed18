' Shows one day of prayer times, the next prayer with a countdown, a rotating strip of Quran and
' devotional items, and a side notice built from occasions and advance reminders. Data comes from
' an attached VelratoReligiousRuntimeService: its SnapshotChanged event or the refresh timer calls
' RefreshSnapshot, which requests a snapshot for the current instant at a fixed UTC+2 offset and
' passes it to BindSnapshot. BindSnapshot fills the labels, picks one notice, and refreshes the
' carousels. The strip picks an item from a minute slot, alternating lists when both have items,
' and splits long text into pages sized to the label; the rotation timer and clicks step through
' pages first, then items. Control width decides compact mode, which hides the prayer table and
' content panel. The timers run only while the control is visible with a runtime attached.
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class UcSilaReligiousPanelHorizontal
    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' Point size used when a page of strip or notice text fits on one line of its label; otherwise
    ''' the smaller size below is used.
    ''' </summary>
    Private Const SingleLineContentFontSize As Single = 9.5F
    Private Const TwoLineContentFontSize As Single = 8.25F
    ''' <summary>
    ''' Nothing while detached; every handler that uses it checks for Nothing first.
    ''' </summary>
    Private _runtime As VelratoReligiousRuntimeService
    Private _canManageCompanySettings As Boolean
    Private _quranItems As New List(Of SilaReligiousContentItem)
    Private _devotionalItems As New List(Of SilaReligiousContentItem)
    ''' <summary>
    ''' Long.MinValue means no slot has been shown yet. Any slot from GetMinuteSlot differs from it,
    ''' so the next selection always runs.
    ''' </summary>
    Private _lastContentMinuteSlot As Long = Long.MinValue
    ''' <summary>
    ''' Added to the slot-based index by clicks on the strip. It is reset to zero when the timer
    ''' moves to a new minute slot or the carousel lists change.
    ''' </summary>
    Private _manualContentOffset As Integer
    ''' <summary>
    ''' Time base kept for clicks, so a click picks from the same moment the strip was last rendered
    ''' for.
    ''' </summary>
    Private _lastRenderedLibyaTime As DateTimeOffset?
    Private _smartContentItem As SilaReligiousContentItem
    Private _smartContentSourceText As String = String.Empty
    ''' <summary>
    ''' Pages of the current item's text; _smartContentPageIndex below must stay inside this list.
    ''' </summary>
    Private _smartContentPages As IReadOnlyList(Of String) = New List(Of String)().AsReadOnly()
    Private _smartContentPageIndex As Integer
    ''' <summary>
    ''' When the current item appeared. The rotation timer waits at least one full minute from here
    ''' before changing item.
    ''' </summary>
    Private _smartContentItemStartedAt As DateTimeOffset?
    Private _activeNoticeSourceText As String = String.Empty
    Private _activeNoticePages As IReadOnlyList(Of String) = New List(Of String)().AsReadOnly()
    Private _activeNoticePageIndex As Integer
    Private _singleLineContentFont As Font
    Private _twoLineContentFont As Font
    ''' <summary>
    ''' Set while a content label's font is being swapped, so the SizeChanged that the swap raises
    ''' does not re-page the text from inside its own render.
    ''' </summary>
    Private _applyingAdaptiveContentFont As Boolean
    Private _compactPresentation As Boolean
    ''' <summary>
    ''' False until the first SetCompactPresentation call, so the first call applies the layout even
    ''' when compact equals the default False.
    ''' </summary>
    Private _presentationInitialized As Boolean
    ''' <summary>
    ''' Forces the first SetSmartStripNotice call to run even for empty text, which would otherwise
    ''' match the initial empty source text and return early.
    ''' </summary>
    Private _noticeInitialized As Boolean
    ''' <summary>
    ''' Only set when the next prayer falls today; UpdatePrayerHighlight uses its integer value as a
    ''' cell position.
    ''' </summary>
    Private _nextPrayer As SilaReligiousPrayerName?

    ''' <summary>
    ''' Builds the layout, then sets the state the first layout depends on.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Runs before anything pages text, because CreatePresentationPages and
        ' FitsPreferredContentFontOnOneLine measure with _singleLineContentFont.
        InitializeAdaptiveContentFonts()
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
        ApplyTheme()
        ' Runs in full once because _noticeInitialized is still False. It hides the notice panel
        ' and gives the content column all of the width.
        SetSmartStripNotice(String.Empty)
        ApplyResponsivePresentation()
        UpdateSoundButtons()
    End Sub

    ''' <summary>
    ''' Sets up a single-line header cell: the text is neither wrapped nor trimmed, is centred
    ''' vertically, and fills its parent with three pixels of margin left and right.
    ''' </summary>
    Private Sub ConfigureHeaderLabel(label As LabelControl, fontSize As Single, bold As Boolean, alignment As HorzAlignment)
        label.Appearance.Font = New Font("Segoe UI", fontSize, If(bold, FontStyle.Bold, FontStyle.Regular))
        label.Appearance.Options.UseFont = True
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.HAlignment = alignment
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.TextOptions.Trimming = Trimming.None
        label.Appearance.TextOptions.WordWrap = WordWrap.NoWrap
        label.AutoSizeMode = LabelAutoSizeMode.None
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3, 0, 3, 0)
    End Sub

    Private Sub ConfigureHeaderButton(button As SimpleButton, toolTipText As String)
        button.AllowFocus = False
        button.Dock = DockStyle.Fill
        button.ImageOptions.Location = ImageLocation.MiddleCenter
        button.PaintStyle = PaintStyles.Light
        button.Margin = New Padding(1)
        button.ToolTip = toolTipText
    End Sub

    Private Sub ConfigureNextLabel(label As LabelControl, fontSize As Single, alignment As HorzAlignment)
        label.Appearance.Font = New Font("Segoe UI", fontSize, FontStyle.Bold)
        label.Appearance.Options.UseFont = True
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.HAlignment = alignment
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.TextOptions.Trimming = Trimming.None
        label.Appearance.TextOptions.WordWrap = WordWrap.NoWrap
        label.AutoSizeMode = LabelAutoSizeMode.None
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3, 0, 3, 0)
    End Sub

    ''' <summary>
    ''' Builds a prayer cell with a fixed 16-pixel caption on top and a larger value label filling
    ''' the rest. The value starts as a dash until a snapshot is bound.
    ''' </summary>
    Private Sub ConfigurePrayerCell(panel As PanelControl, caption As LabelControl, value As LabelControl, captionText As String)
        panel.BorderStyle = BorderStyles.NoBorder
        panel.Dock = DockStyle.Fill
        panel.Margin = New Padding(1)
        panel.Padding = New Padding(1)
        ' WinForms docks the last control in the collection first. Adding value before caption
        ' lets the caption claim the top strip before value fills what is left.
        panel.Controls.Add(value)
        panel.Controls.Add(caption)
        caption.Appearance.Font = New Font("Segoe UI", 8.0F, FontStyle.Bold)
        caption.Appearance.Options.UseFont = True
        caption.Appearance.Options.UseTextOptions = True
        caption.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        caption.Appearance.TextOptions.VAlignment = VertAlignment.Center
        caption.Appearance.TextOptions.Trimming = Trimming.None
        caption.Appearance.TextOptions.WordWrap = WordWrap.NoWrap
        caption.AutoSizeMode = LabelAutoSizeMode.None
        caption.Dock = DockStyle.Top
        caption.Height = 16
        caption.Text = captionText
        value.Appearance.Font = New Font("Segoe UI", 10.0F, FontStyle.Bold)
        value.Appearance.Options.UseFont = True
        value.Appearance.Options.UseTextOptions = True
        value.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        value.Appearance.TextOptions.VAlignment = VertAlignment.Center
        value.Appearance.TextOptions.Trimming = Trimming.None
        value.Appearance.TextOptions.WordWrap = WordWrap.NoWrap
        value.AutoSizeMode = LabelAutoSizeMode.None
        value.Dock = DockStyle.Fill
        value.Text = "—"
    End Sub

    ''' <summary>
    ''' Content labels start at the smaller two-line size; ApplyAdaptiveContentFont later switches
    ''' each page to the larger font when it fits.
    ''' </summary>
    Private Sub ConfigureContentLabel(label As LabelControl, bold As Boolean)
        label.Appearance.Font = New Font("Segoe UI", TwoLineContentFontSize, If(bold, FontStyle.Bold, FontStyle.Regular))
        label.Appearance.Options.UseFont = True
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.TextOptions.Trimming = Trimming.None
        label.Appearance.TextOptions.WordWrap = WordWrap.NoWrap
        label.AutoSizeMode = LabelAutoSizeMode.None
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(0)
    End Sub

    Public Property CanManageCompanySettings As Boolean
        Get
            Return _canManageCompanySettings
        End Get
        Set(value As Boolean)
            _canManageCompanySettings = value
        End Set
    End Property

    ''' <summary>
    ''' Returns early for the instance already attached, so the event handler is never added twice.
    ''' Otherwise it detaches the old runtime, subscribes the new one, and refreshes straight away.
    ''' Passing Nothing leaves the control showing the unavailable state.
    ''' </summary>
    Public Sub AttachRuntime(runtime As VelratoReligiousRuntimeService)
        If _runtime Is runtime Then Return
        DetachRuntime()
        _runtime = runtime
        If _runtime IsNot Nothing Then
            AddHandler _runtime.SnapshotChanged, AddressOf RuntimeSnapshotChanged
        End If
        RefreshSnapshot()
        UpdateTimers()
    End Sub

    ''' <summary>
    ''' Unsubscribes, stops both timers and disables the sound buttons. The labels keep whatever was
    ''' last bound until the next refresh.
    ''' </summary>
    Friend Sub DetachRuntime()
        If _runtime IsNot Nothing Then RemoveHandler _runtime.SnapshotChanged, AddressOf RuntimeSnapshotChanged
        _runtime = Nothing
        refreshTimer.Stop()
        contentRotationTimer.Stop()
        UpdateSoundButtons()
    End Sub

    ''' <summary>
    ''' Drops events from any runtime other than the one attached now, and drops events while
    ''' hidden, because PanelVisibilityChanged refreshes when the control is shown again.
    ''' </summary>
    Private Sub RuntimeSnapshotChanged(sender As Object, e As EventArgs)
        If IsDisposed OrElse Disposing OrElse sender IsNot _runtime OrElse Not Visible Then Return
        ' The event may arrive on another thread, so the refresh is queued to the UI thread.
        ' Nothing happens before the handle exists.
        If InvokeRequired Then
            If IsHandleCreated Then
                Try
                    ' The catch swallows the failure only when the control was torn down between
                    ' the checks and the call; any other InvalidOperationException still
                    ' propagates.
                    BeginInvoke(CType(Sub() RefreshSnapshot(), MethodInvoker))
                Catch ex As InvalidOperationException When IsDisposed OrElse Disposing OrElse Not IsHandleCreated
                End Try
            End If
            Return
        End If
        RefreshSnapshot()
    End Sub

    ''' <summary>
    ''' Also the refresh timer's Tick handler. It updates the sound buttons first, so their state
    ''' stays current even when no runtime is attached.
    ''' </summary>
    Private Sub RefreshSnapshot() Handles refreshTimer.Tick
        If IsDisposed OrElse Disposing OrElse Not Visible Then Return
        UpdateSoundButtons()
        If _runtime Is Nothing Then
            BindUnavailable("البيانات غير متاحة.")
            Return
        End If
        ' The snapshot is requested for the current instant converted to a UTC+2 offset, the same
        ' offset the content rotation uses.
        BindSnapshot(_runtime.GetDaySnapshot(DateTimeOffset.Now.ToOffset(TimeSpan.FromHours(2))))
    End Sub

    ''' <summary>
    ''' Public entry point. A null snapshot, one marked unavailable, or one with no times goes to
    ''' BindUnavailable. Only the null case uses the fixed message; otherwise the snapshot's own
    ''' status message is passed on.
    ''' </summary>
    Public Sub BindSnapshot(snapshot As SilaReligiousDaySnapshot)
        If IsDisposed OrElse Disposing Then Return
        If snapshot Is Nothing OrElse Not snapshot.IsAvailable OrElse snapshot.Times Is Nothing Then
            BindUnavailable(If(snapshot Is Nothing, "البيانات غير متاحة.", snapshot.StatusMessage))
            Return
        End If

        lblCity.Text = If(snapshot.City Is Nothing, "مواقيت الصلاة", snapshot.City.NameAr & " · مواقيت الصلاة")
        lblCity.ToolTip = lblCity.Text
        lblDates.Text = BuildDateCaption(snapshot)
        lblDates.ToolTip = lblDates.Text
        SetPrayerTimes(snapshot)

        ' Cleared first so no cell stays highlighted when the next prayer is missing or falls
        ' tomorrow. For example, after Isha the next Fajr is tomorrow: nothing is highlighted and
        ' the countdown gets a tomorrow prefix.
        _nextPrayer = Nothing
        If snapshot.NextPrayer Is Nothing Then
            lblNextPrayer.Text = "لا يوجد وقت تالٍ"
            lblNextPrayerTime.Text = "—"
            lblCountdown.Text = String.Empty
        Else
            If Not snapshot.NextPrayer.IsTomorrow Then _nextPrayer = snapshot.NextPrayer.Prayer
            lblNextPrayer.Text = "الصلاة القادمة: " & snapshot.NextPrayer.DisplayCaption
            lblNextPrayerTime.Text = FormatPrayerTime(snapshot.NextPrayer.OccursAt.TimeOfDay)
            lblCountdown.Text = CountdownText(snapshot.Countdown)
            If snapshot.NextPrayer.IsTomorrow Then lblCountdown.Text = "غدًا · " & lblCountdown.Text
        End If

        ' Runs after _nextPrayer is settled, because it reads that field to choose the highlighted
        ' cell.
        UpdatePrayerHighlight()

        BindNotices(snapshot.Occasions, snapshot.AdvanceReminders)
        BindCarousels(snapshot.QuranCarouselItems, snapshot.DevotionalCarouselItems)
    End Sub

    ''' <summary>
    ''' The Gregorian part uses the ar-LY culture. The Hijri day and year use invariant digits, and
    ''' the month name and an expected marker are appended when the Hijri status is Expected.
    ''' </summary>
    Private Function BuildDateCaption(snapshot As SilaReligiousDaySnapshot) As String
        Dim caption = snapshot.GregorianDate.ToString("yyyy/MM/dd", New CultureInfo("ar-LY"))
        If snapshot.HijriDay IsNot Nothing Then
            caption &= "  •  " & snapshot.HijriDay.DayNumber.ToString(CultureInfo.InvariantCulture) &
                " " & snapshot.HijriDay.MonthAr & " " & snapshot.HijriDay.YearNumber.ToString(CultureInfo.InvariantCulture) & " هـ" &
                If(snapshot.HijriDay.Status = SilaReligiousHijriStatus.Expected, " • متوقع", String.Empty)
        End If
        Return caption
    End Function

    Private Sub SetPrayerTimes(snapshot As SilaReligiousDaySnapshot)
        lblFajr.Text = FormatPrayerTime(snapshot.Times.Fajr)
        lblSunrise.Text = FormatPrayerTime(snapshot.Times.Sunrise)
        ' The caption follows the snapshot's date, not the machine clock, so a Friday snapshot
        ' labels the Dhuhr cell as Friday prayer.
        lblDhuhrCaption.Text = If(snapshot.GregorianDate.DayOfWeek = DayOfWeek.Friday, "الجمعة", "الظهر")
        lblDhuhr.Text = FormatPrayerTime(snapshot.Times.Dhuhr)
        lblAsr.Text = FormatPrayerTime(snapshot.Times.Asr)
        lblMaghrib.Text = FormatPrayerTime(snapshot.Times.Maghrib)
        lblIsha.Text = FormatPrayerTime(snapshot.Times.Isha)
    End Sub

    ''' <summary>
    ''' Merges occasions and reminders into (priority, text) pairs. Null lists, null entries and
    ''' blank captions are skipped, and both kinds get the same suffix when only expected.
    ''' </summary>
    Private Sub BindNotices(occasions As IEnumerable(Of SilaReligiousOccasion), reminders As IEnumerable(Of SilaReligiousAdvanceReminder))
        Dim notices As New List(Of KeyValuePair(Of Integer, String))
        Dim smartNotice As String

        For Each occasion In If(occasions, Linq.Enumerable.Empty(Of SilaReligiousOccasion)())
            ' The weekly Friday occasion is left out because the Dhuhr cell's caption already
            ' marks Friday.
            If occasion Is Nothing OrElse String.IsNullOrWhiteSpace(occasion.CaptionAr) OrElse IsRedundantWeekdayOccasion(occasion) Then Continue For
            Dim noticeText = occasion.CaptionAr & If(occasion.Status = SilaReligiousHijriStatus.Expected, " — متوقع، بانتظار الإعلان الرسمي", String.Empty)
            notices.Add(New KeyValuePair(Of Integer, String)(occasion.Priority, noticeText))
        Next

        For Each reminder In If(reminders, Linq.Enumerable.Empty(Of SilaReligiousAdvanceReminder)())
            If reminder Is Nothing OrElse String.IsNullOrWhiteSpace(reminder.CaptionAr) Then Continue For
            Dim noticeText = reminder.CaptionAr & If(reminder.IsExpected, " — متوقع، بانتظار الإعلان الرسمي", String.Empty)
            notices.Add(New KeyValuePair(Of Integer, String)(reminder.Priority, noticeText))
        Next

        ' Only one notice is shown: the highest priority wins and ties go to the text that sorts
        ' first in the current culture. For example, priorities 5 and 3 show the priority-5 text.
        ' An empty list yields Nothing, which hides the notice panel.
        smartNotice = notices.
            OrderByDescending(Function(item) item.Key).
            ThenBy(Function(item) item.Value, StringComparer.CurrentCulture).
            Select(Function(item) item.Value).
            FirstOrDefault()
        SetSmartStripNotice(smartNotice)
    End Sub

    Private Shared Function IsRedundantWeekdayOccasion(occasion As SilaReligiousOccasion) As Boolean
        Return occasion IsNot Nothing AndAlso String.Equals(occasion.Id, "weekly-friday", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns early once initialized if the text is unchanged, with null treated as empty. This
    ''' keeps periodic refreshes from resetting the notice back to its first page.
    ''' </summary>
    Private Sub SetSmartStripNotice(value As String)
        Dim hasNotice = Not String.IsNullOrWhiteSpace(value)
        If _noticeInitialized AndAlso String.Equals(_activeNoticeSourceText, If(value, String.Empty), StringComparison.Ordinal) Then Return
        _noticeInitialized = True
        _activeNoticeSourceText = If(hasNotice, value, String.Empty)
        pnlActiveNotice.Visible = hasNotice
        lblActiveNotice.ToolTip = _activeNoticeSourceText

        ' The notice takes 35 percent beside the content when present; otherwise the content
        ' column takes the whole width.
        contentLayout.ColumnStyles(0).Width = If(hasNotice, 65.0F, 100.0F)
        contentLayout.ColumnStyles(1).Width = If(hasNotice, 35.0F, 0.0F)
        ' Forces layout now so the notice label has its new width before RebuildActiveNoticePages
        ' measures it.
        contentLayout.PerformLayout()
        RebuildActiveNoticePages(resetIndex:=True)
    End Sub

    ''' <summary>
    ''' The rotation restarts only when the normalized lists really changed or nothing is shown yet.
    ''' Periodic snapshot refreshes therefore keep the current item, page and click offset.
    ''' </summary>
    Private Sub BindCarousels(quranItems As IEnumerable(Of SilaReligiousContentItem), devotionalItems As IEnumerable(Of SilaReligiousContentItem))
        Dim nextQuranItems = NormalizeCarouselItems(quranItems)
        Dim nextDevotionalItems = NormalizeCarouselItems(devotionalItems)
        Dim carouselChanged = Not CarouselItemsEqual(_quranItems, nextQuranItems) OrElse
            Not CarouselItemsEqual(_devotionalItems, nextDevotionalItems)
        _quranItems = nextQuranItems
        _devotionalItems = nextDevotionalItems

        Dim libyaNow = DateTimeOffset.Now.ToOffset(TimeSpan.FromHours(2))
        ' Updated on every bind, even when nothing is redrawn, so a later click uses a fresh time
        ' base.
        _lastRenderedLibyaTime = libyaNow

        If carouselChanged OrElse _smartContentItem Is Nothing Then
            _lastContentMinuteSlot = Long.MinValue
            _manualContentOffset = 0
            ShowSmartContentForLibyaTime(libyaNow)
        End If
    End Sub

    ''' <summary>
    ''' Compares position by position on Id, text, reference and repeat count only. A change to
    ''' hadith reference or grade alone does not count as a change and does not refresh the tooltip.
    ''' A null list or a null entry counts as different.
    ''' </summary>
    Private Shared Function CarouselItemsEqual(first As IList(Of SilaReligiousContentItem), second As IList(Of SilaReligiousContentItem)) As Boolean
        If first Is Nothing OrElse second Is Nothing OrElse first.Count <> second.Count Then Return False

        For index = 0 To first.Count - 1
            Dim firstItem = first(index)
            Dim secondItem = second(index)
            If firstItem Is Nothing OrElse secondItem Is Nothing Then Return False
            If Not String.Equals(firstItem.Id, secondItem.Id, StringComparison.Ordinal) OrElse
                    Not String.Equals(firstItem.TextAr, secondItem.TextAr, StringComparison.Ordinal) OrElse
                    Not String.Equals(firstItem.Reference, secondItem.Reference, StringComparison.Ordinal) OrElse
                    firstItem.RepeatCount <> secondItem.RepeatCount Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Keeps only active, non-null items with non-blank text and sorts them by Id ignoring case.
    ''' The modulo indexing in SelectSmartContentForMinute then maps a given slot to the same item
    ''' whatever order the source delivered.
    ''' </summary>
    Private Shared Function NormalizeCarouselItems(items As IEnumerable(Of SilaReligiousContentItem)) As List(Of SilaReligiousContentItem)
        Return If(items, Linq.Enumerable.Empty(Of SilaReligiousContentItem)()).
            Where(Function(item) item IsNot Nothing AndAlso item.Active AndAlso Not String.IsNullOrWhiteSpace(item.TextAr)).
            OrderBy(Function(item) item.Id, StringComparer.OrdinalIgnoreCase).
            ToList()
    End Function

    ''' <summary>
    ''' Each tick first advances the notice page. It then shows the next page of the current item if
    ''' one remains; after the last page the item stays on screen until a new minute slot starts.
    ''' </summary>
    Private Sub RotateContent(sender As Object, e As EventArgs) Handles contentRotationTimer.Tick
        If Not Visible Then Return

        Dim libyaNow = DateTimeOffset.Now.ToOffset(TimeSpan.FromHours(2))
        _lastRenderedLibyaTime = libyaNow
        AdvanceActiveNoticePage()

        If _smartContentPages.Count > 0 AndAlso _smartContentPageIndex < _smartContentPages.Count - 1 Then
            _smartContentPageIndex += 1
            RenderSmartContentPage()
            Return
        End If

        Dim totalMinuteSlot = GetMinuteSlot(libyaNow)
        If totalMinuteSlot = _lastContentMinuteSlot Then Return
        ' Also waits one full minute since the item appeared. For example, an item shown at
        ' 10:00:40 is not replaced by a tick at 10:01:05, even though the slot changed, but is
        ' replaced by the first tick from 10:01:40 on.
        If Not _smartContentItemStartedAt.HasValue OrElse libyaNow - _smartContentItemStartedAt.Value < TimeSpan.FromMinutes(1) Then Return

        ' Automatic rotation goes back to the purely time-based item, dropping any click offset.
        _manualContentOffset = 0
        SelectSmartContentForMinute(totalMinuteSlot, libyaNow)
    End Sub

    ''' <summary>
    ''' Keeps the click offset while still in the same minute slot and clears it for a new slot,
    ''' then selects and shows the item for that slot.
    ''' </summary>
    Friend Sub ShowSmartContentForLibyaTime(libyaNow As DateTimeOffset)
        Dim totalMinuteSlot = GetMinuteSlot(libyaNow)
        _lastRenderedLibyaTime = libyaNow
        If totalMinuteSlot <> _lastContentMinuteSlot Then _manualContentOffset = 0
        SelectSmartContentForMinute(totalMinuteSlot, libyaNow)
    End Sub

    ''' <summary>
    ''' With both lists filled, even slots take a Quran item and odd slots a devotional item, each
    ''' indexed by slot \ 2 plus the offset. For example, slot 1001 with three devotional items and
    ''' offset 0 gives 500 Mod 3 = 2, the third item. With one list, slot plus offset indexes it
    ''' directly. With no items the strip is cleared.
    ''' </summary>
    Private Sub SelectSmartContentForMinute(totalMinuteSlot As Long, displayTime As DateTimeOffset)
        Dim selectedItem As SilaReligiousContentItem = Nothing
        _lastContentMinuteSlot = totalMinuteSlot

        If _quranItems.Count > 0 AndAlso _devotionalItems.Count > 0 Then
            If totalMinuteSlot Mod 2 = 0 Then
                selectedItem = _quranItems(CInt((totalMinuteSlot \ 2 + _manualContentOffset) Mod _quranItems.Count))
            Else
                selectedItem = _devotionalItems(CInt((totalMinuteSlot \ 2 + _manualContentOffset) Mod _devotionalItems.Count))
            End If
        ElseIf _quranItems.Count > 0 Then
            selectedItem = _quranItems(CInt((totalMinuteSlot + _manualContentOffset) Mod _quranItems.Count))
        ElseIf _devotionalItems.Count > 0 Then
            selectedItem = _devotionalItems(CInt((totalMinuteSlot + _manualContentOffset) Mod _devotionalItems.Count))
        End If

        ShowSmartContentItem(selectedItem, displayTime)
    End Sub

    ''' <summary>
    ''' A click pages through the current item first; only a click on its last page moves to another
    ''' item. For example, with three pages, two clicks show pages 2 and 3 and the third click
    ''' changes item.
    ''' </summary>
    Private Sub AdvanceSmartContent(sender As Object, e As EventArgs) Handles pnlRotatingContent.Click, lblSmartContent.Click
        If _quranItems.Count = 0 AndAlso _devotionalItems.Count = 0 Then Return
        If _smartContentPages.Count > 0 AndAlso _smartContentPageIndex < _smartContentPages.Count - 1 Then
            _smartContentPageIndex += 1
            RenderSmartContentPage()
            Return
        End If

        ' A click moves one item further in the same list. It reuses the slot of the item on
        ' display so the slot stays the same, and only the offset changes.
        _manualContentOffset += 1
        ' Falls back to the current UTC+2 time when nothing has been rendered since the last
        ' unavailable state.
        Dim manualTime = If(_lastRenderedLibyaTime, DateTimeOffset.Now.ToOffset(TimeSpan.FromHours(2)))
        SelectSmartContentForMinute(If(_lastContentMinuteSlot = Long.MinValue, GetMinuteSlot(manualTime), _lastContentMinuteSlot), manualTime)
    End Sub

    Private Sub AdvanceActiveNotice(sender As Object, e As EventArgs) Handles pnlActiveNotice.Click, lblActiveNotice.Click
        AdvanceActiveNoticePage()
    End Sub

    ''' <summary>
    ''' Unlike the content strip, notice pages wrap back to the first page; with zero or one page
    ''' nothing changes.
    ''' </summary>
    Private Sub AdvanceActiveNoticePage()
        If _activeNoticePages.Count <= 1 Then Return
        _activeNoticePageIndex = (_activeNoticePageIndex + 1) Mod _activeNoticePages.Count
        RenderActiveNoticePage()
    End Sub

    ''' <summary>
    ''' Counts whole minutes since 2000-01-01 on the UTC+2 clock. For example, 2000-01-02 01:30
    ''' gives 1 × 1440 + 60 + 30 = 1530. Consecutive minutes differ by one, so the parity, and with
    ''' it the chosen list, alternates every minute.
    ''' </summary>
    Private Shared Function GetMinuteSlot(libyaNow As DateTimeOffset) As Long
        Return CLng((libyaNow.Date - New Date(2000, 1, 1)).TotalDays) * 1440L + libyaNow.Hour * 60L + libyaNow.Minute
    End Function

    ''' <summary>
    ''' Records the item and its start time, which RotateContent uses for its one-minute wait. A
    ''' null item clears the text, the pages and the tooltip.
    ''' </summary>
    Private Sub ShowSmartContentItem(item As SilaReligiousContentItem, displayTime As DateTimeOffset)
        _smartContentItem = item
        _smartContentItemStartedAt = displayTime

        If item Is Nothing Then
            _smartContentSourceText = String.Empty
            _smartContentPages = New List(Of String)().AsReadOnly()
            _smartContentPageIndex = 0
            lblSmartContent.Text = String.Empty
            lblSmartContent.ToolTip = String.Empty
            Return
        End If

        _smartContentSourceText = item.TextAr
        RebuildSmartContentPages(resetIndex:=True)
        ' The tooltip shows the full text even when the label shows one page, followed by the
        ' non-blank reference, hadith reference, grade and repeat count, then a click hint. A
        ' repeat count of one or none is left out.
        lblSmartContent.ToolTip = String.Join(Environment.NewLine, {
            item.TextAr,
            If(String.IsNullOrWhiteSpace(item.Reference), String.Empty, "المرجع: " & item.Reference),
            If(String.IsNullOrWhiteSpace(item.HadithReference), String.Empty, "مرجع الحديث: " & item.HadithReference),
            If(String.IsNullOrWhiteSpace(item.HadithGrade), String.Empty, "الدرجة: " & item.HadithGrade),
            If(item.RepeatCount.HasValue AndAlso item.RepeatCount.Value > 1, "التكرار: " & item.RepeatCount.Value.ToString(CultureInfo.InvariantCulture), String.Empty),
            "انقر لعرض التالي"
        }.Where(Function(value) Not String.IsNullOrWhiteSpace(value)).ToArray())
    End Sub

    ''' <summary>
    ''' A new item starts at page 0. A resize keeps the reader's page, clamped to the new count:
    ''' page index 3 of 5 becomes index 2 when the text now splits into 3 pages.
    ''' </summary>
    Private Sub RebuildSmartContentPages(resetIndex As Boolean)
        _smartContentPages = CreatePresentationPages(_smartContentSourceText, lblSmartContent)
        If resetIndex Then
            _smartContentPageIndex = 0
        Else
            _smartContentPageIndex = Math.Min(_smartContentPageIndex, Math.Max(0, _smartContentPages.Count - 1))
        End If
        RenderSmartContentPage()
    End Sub

    Private Sub RebuildActiveNoticePages(resetIndex As Boolean)
        _activeNoticePages = CreatePresentationPages(_activeNoticeSourceText, lblActiveNotice)
        If resetIndex Then
            _activeNoticePageIndex = 0
        Else
            _activeNoticePageIndex = Math.Min(_activeNoticePageIndex, Math.Max(0, _activeNoticePages.Count - 1))
        End If
        RenderActiveNoticePage()
    End Sub

    ''' <summary>
    ''' Pages are measured with the larger single-line font against the label's current client
    ''' width. A zero width is raised to 1 so the pager always receives a positive width.
    ''' </summary>
    Private Function CreatePresentationPages(sourceText As String, label As LabelControl) As IReadOnlyList(Of String)
        If String.IsNullOrEmpty(sourceText) Then Return New List(Of String)().AsReadOnly()
        Return SilaReligiousTextPager.CreatePages(sourceText, Math.Max(1, label.ClientSize.Width), _singleLineContentFont, 1)
    End Function

    ''' <summary>
    ''' The font is chosen before the text is assigned, so the label is never drawn with the new
    ''' text in the old size.
    ''' </summary>
    Private Sub RenderSmartContentPage()
        Dim pageText = If(_smartContentPages.Count = 0, String.Empty, _smartContentPages(_smartContentPageIndex))
        ApplyAdaptiveContentFont(lblSmartContent, pageText)
        lblSmartContent.Text = pageText
    End Sub

    Private Sub RenderActiveNoticePage()
        Dim pageText = If(_activeNoticePages.Count = 0, String.Empty, _activeNoticePages(_activeNoticePageIndex))
        ApplyAdaptiveContentFont(lblActiveNotice, pageText)
        lblActiveNotice.Text = pageText
    End Sub

    ''' <summary>
    ''' Both sizes use the label's design-time family and bold style, so a swap changes only the
    ''' size.
    ''' </summary>
    Private Sub InitializeAdaptiveContentFonts()
        Dim contentFontFamily = lblSmartContent.Appearance.Font.FontFamily
        _singleLineContentFont = New Font(contentFontFamily, SingleLineContentFontSize, FontStyle.Bold, GraphicsUnit.Point)
        _twoLineContentFont = New Font(contentFontFamily, TwoLineContentFontSize, FontStyle.Bold, GraphicsUnit.Point)
    End Sub

    ''' <summary>
    ''' Uses the larger font only when the page fits on one line. Assignment is skipped when the
    ''' look already matches, which avoids a needless resize and re-layout on every page.
    ''' </summary>
    Private Sub ApplyAdaptiveContentFont(label As LabelControl, pageText As String)
        If label Is Nothing OrElse _twoLineContentFont Is Nothing Then Return
        Dim targetFont = _twoLineContentFont
        If FitsPreferredContentFontOnOneLine(label, pageText) Then targetFont = _singleLineContentFont
        If FontMatches(label.Appearance.Font, targetFont) Then Return

        ' Any SizeChanged raised by the font assignment is ignored by PresentationWidthChanged
        ' until the flag clears; Finally clears it even if the assignment throws.
        _applyingAdaptiveContentFont = True
        Try
            label.Appearance.Font = targetFont
            label.Appearance.Options.UseFont = True
        Finally
            _applyingAdaptiveContentFont = False
        End Try
    End Sub

    ''' <summary>
    ''' Empty text or text with any CR or LF never counts as fitting. The text is measured
    ''' right-to-left on a single line without padding and must fit both the width and the height of
    ''' the client area. For example, a 300×20 client and a 280×17 measurement fit, so the 9.5-point
    ''' font is used.
    ''' </summary>
    Private Function FitsPreferredContentFontOnOneLine(label As LabelControl, value As String) As Boolean
        If String.IsNullOrEmpty(value) OrElse _singleLineContentFont Is Nothing OrElse value.IndexOfAny({ControlChars.Cr, ControlChars.Lf}) >= 0 Then Return False
        Dim metrics = TextRenderer.MeasureText(
            value,
            _singleLineContentFont,
            New Size(Integer.MaxValue, Integer.MaxValue),
            TextFormatFlags.RightToLeft Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding)
        Return metrics.Width <= Math.Max(1, label.ClientSize.Width) AndAlso metrics.Height <= Math.Max(1, label.ClientSize.Height)
    End Function

    ''' <summary>
    ''' Compares by look rather than by reference: family name ignoring case, size within 0.01
    ''' point, and style. A different Font instance with the same appearance still counts as a
    ''' match.
    ''' </summary>
    Private Shared Function FontMatches(currentFont As Font, targetFont As Font) As Boolean
        Return currentFont IsNot Nothing AndAlso targetFont IsNot Nothing AndAlso
            String.Equals(currentFont.FontFamily.Name, targetFont.FontFamily.Name, StringComparison.OrdinalIgnoreCase) AndAlso
            Math.Abs(currentFont.Size - targetFont.Size) < 0.01F AndAlso
            currentFont.Style = targetFont.Style
    End Function

    ''' <summary>
    ''' A resize re-pages the current text while keeping the current page. It skips labels with no
    ''' text and size changes caused by a font swap.
    ''' </summary>
    Private Sub PresentationWidthChanged(sender As Object, e As EventArgs) Handles lblSmartContent.SizeChanged, lblActiveNotice.SizeChanged
        If _applyingAdaptiveContentFont Then Return
        If sender Is lblSmartContent Then
            If Not String.IsNullOrEmpty(_smartContentSourceText) Then RebuildSmartContentPages(resetIndex:=False)
        ElseIf Not String.IsNullOrEmpty(_activeNoticeSourceText) Then
            RebuildActiveNoticePages(resetIndex:=False)
        End If
    End Sub

    ''' <summary>
    ''' Resets the display and all strip state to placeholders. Because _smartContentItem becomes
    ''' Nothing, the next good snapshot always restarts the rotation in BindCarousels.
    ''' </summary>
    Private Sub BindUnavailable(message As String)
        _nextPrayer = Nothing
        UpdatePrayerHighlight()

        lblCity.Text = "مواقيت الصلاة"
        lblCity.ToolTip = lblCity.Text
        ' Uses the machine's local date, since no snapshot date is available here.
        lblDates.Text = Date.Today.ToString("dddd، d MMMM yyyy", New CultureInfo("ar-LY"))
        lblDates.ToolTip = lblDates.Text
        ' A status message about the city gets a prompt to choose one; any other message gets a
        ' general unavailable text.
        lblNextPrayer.Text = If(IsCitySelectionMessage(message), "اختر المدينة لعرض المواقيت", "المواقيت غير متاحة حالياً")
        lblNextPrayerTime.Text = "—"
        lblCountdown.Text = String.Empty
        For Each label In {lblFajr, lblSunrise, lblDhuhr, lblAsr, lblMaghrib, lblIsha}
            label.Text = "—"
        Next
        _quranItems.Clear()
        _devotionalItems.Clear()
        _lastContentMinuteSlot = Long.MinValue
        _manualContentOffset = 0
        _lastRenderedLibyaTime = Nothing
        _smartContentItem = Nothing
        _smartContentItemStartedAt = Nothing
        _smartContentSourceText = String.Empty
        _smartContentPages = New List(Of String)().AsReadOnly()
        _smartContentPageIndex = 0
        SetSmartStripNotice(String.Empty)
        lblSmartContent.Text = If(IsCitySelectionMessage(message), "اختر مدينة هذا الجهاز من الإعدادات.", String.Empty)
        lblSmartContent.ToolTip = lblSmartContent.Text
    End Sub

    ''' <summary>
    ''' Only checks whether either of two word forms appears in the message; a null message is
    ''' treated as empty and gives False.
    ''' </summary>
    Private Shared Function IsCitySelectionMessage(message As String) As Boolean
        Dim messageText = If(message, String.Empty)
        Return messageText.Contains("المدينة") OrElse messageText.Contains("مدينة")
    End Function

    ''' <summary>
    ''' Negative values become zero and seconds are dropped. Under one hour it shows minutes only;
    ''' otherwise it shows total hours and two-digit minutes. For example, 45 minutes gives "45 د",
    ''' 1:05 gives "1 س 05 د", and 26 hours gives "26 س 00 د".
    ''' </summary>
    Private Shared Function DurationText(value As TimeSpan) As String
        Dim safeValue = If(value < TimeSpan.Zero, TimeSpan.Zero, value)
        Dim totalHours = CInt(Math.Floor(safeValue.TotalHours))
        If totalHours <= 0 Then Return safeValue.Minutes.ToString(CultureInfo.InvariantCulture) & " د"
        Return totalHours.ToString(CultureInfo.InvariantCulture) & " س " & safeValue.Minutes.ToString("00", CultureInfo.InvariantCulture) & " د"
    End Function

    ''' <summary>
    ''' Null gives an empty string, and zero or negative gives the arrival text. Under a minute gets
    ''' its own text; otherwise the duration gets a prefix. For example, 90 seconds becomes the
    ''' prefix plus "1 د".
    ''' </summary>
    Private Shared Function CountdownText(value As TimeSpan?) As String
        If Not value.HasValue Then Return String.Empty
        Dim remaining = value.Value
        If remaining < TimeSpan.Zero Then remaining = TimeSpan.Zero
        If remaining = TimeSpan.Zero Then Return "حان الموعد"
        If remaining.TotalMinutes < 1 Then Return "أقل من دقيقة"
        Return "بعد " & DurationText(remaining)
    End Function

    ''' <summary>
    ''' A 12-hour clock without an AM/PM marker, ignoring any day part: 13:05 gives "1:05", 00:30
    ''' gives "12:30", and 12:00 gives "12:00".
    ''' </summary>
    Private Shared Function FormatPrayerTime(value As TimeSpan) As String
        Dim hour = value.Hours Mod 12
        If hour = 0 Then hour = 12
        Return hour.ToString(CultureInfo.InvariantCulture) & ":" & value.Minutes.ToString("00", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Snapshot events are ignored while hidden, so showing the control fetches a fresh snapshot at
    ''' once.
    ''' </summary>
    Private Sub PanelVisibilityChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        UpdateTimers()
        If Visible AndAlso _runtime IsNot Nothing Then RefreshSnapshot()
    End Sub

    ''' <summary>
    ''' The rotation timer is left off in compact mode because the strip is hidden there.
    ''' </summary>
    Private Sub UpdateTimers()
        If Visible AndAlso _runtime IsNot Nothing Then
            refreshTimer.Start()
            If Not _compactPresentation Then contentRotationTimer.Start()
        Else
            refreshTimer.Stop()
            contentRotationTimer.Stop()
        End If
    End Sub

    Private Sub OpenLibrary(sender As Object, e As EventArgs) Handles lblNextPrayer.Click, btnLibrary.Click
        If _runtime Is Nothing Then Return
        ' The same form class is opened here with third argument False and from OpenSettings with
        ' True. The fourth argument is True in compact mode or when the next-prayer label was
        ' clicked. Using disposes the modal dialog after it closes.
        Using panel As New FrmVelratoReligiousLibrary(_runtime, _canManageCompanySettings, False, _compactPresentation OrElse sender Is lblNextPrayer)
            panel.ShowDialog(FindForm())
        End Using
    End Sub

    Private Sub OpenSettings(sender As Object, e As EventArgs) Handles btnSettings.Click
        If _runtime Is Nothing Then Return
        Using panel As New FrmVelratoReligiousLibrary(_runtime, _canManageCompanySettings, True, False)
            panel.ShowDialog(FindForm())
        End Using
    End Sub

    Private Sub ThemeChanged(sender As Object, e As EventArgs)
        ' Ignored during disposal, since the handler is attached to the shared default
        ' look-and-feel.
        If Not IsDisposed AndAlso Not Disposing Then ApplyTheme()
    End Sub

    ''' <summary>
    ''' Exactly one of the two sound buttons is visible: the sound-on button only when a runtime
    ''' exists and its effective settings enable the notification sound. Both are disabled without a
    ''' runtime. The muted button's tooltip tells a session mute apart from sound switched off in
    ''' settings.
    ''' </summary>
    Private Sub UpdateSoundButtons()
        If btnSoundOn Is Nothing OrElse btnSoundMuted Is Nothing Then Return
        Dim running = _runtime IsNot Nothing
        Dim soundEnabled = running AndAlso _runtime.EffectiveSettings.NotificationSound
        btnSoundOn.Visible = soundEnabled
        btnSoundMuted.Visible = Not soundEnabled
        btnSoundOn.Enabled = running
        btnSoundMuted.Enabled = running
        btnSoundMuted.ToolTip = If(running AndAlso _runtime.SessionSoundMuted,
            "الصوت مكتوم حتى نهاية الجلسة؛ انقر للاستعادة",
            "الصوت معطل من الإعدادات؛ انقر لعرضها")
    End Sub

    Private Sub ToggleSessionSound(sender As Object, e As EventArgs) Handles btnSoundOn.Click, btnSoundMuted.Click
        If _runtime Is Nothing Then Return
        ' When sound is switched off in settings and not just muted for the session, a click opens
        ' settings instead of toggling. Otherwise it flips the session mute and refreshes the
        ' buttons.
        If Not _runtime.SessionSoundMuted AndAlso Not _runtime.EffectiveSettings.NotificationSound Then
            OpenSettings(sender, e)
            Return
        End If

        _runtime.SetSessionSoundMuted(Not _runtime.SessionSoundMuted)
        UpdateSoundButtons()
    End Sub

    Private Sub ResponsiveSizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ApplyResponsivePresentation()
    End Sub

    Private Sub ApplyResponsivePresentation()
        ' Needs at least five row styles, because SetCompactPresentation writes rows 3 and 4 and
        ' reads row 0.
        If layoutRoot Is Nothing OrElse layoutRoot.RowStyles.Count < 5 Then Return
        ' Scales the pixel width to 96 DPI, treating any lower DeviceDpiOf result as 96. For
        ' example, 600 pixels at 192 gives 300 logical units, which is under 400, so the control
        ' goes compact.
        Dim logicalWidth = Me.Width * 96.0R / Math.Max(96, DeviceDpiOf(Me))
        SetCompactPresentation(logicalWidth < 400.0R)
    End Sub

    ''' <summary>
    ''' A no-op when the mode is unchanged after the first call. Compact mode hides the prayer table
    ''' and content panel and collapses rows 3 and 4. Otherwise row 3 is sized from row 0 at 40/24
    ''' (24 gives 40), and row 4 takes the remaining percentage.
    ''' </summary>
    Friend Sub SetCompactPresentation(compact As Boolean)
        If _presentationInitialized AndAlso _compactPresentation = compact Then Return
        _presentationInitialized = True
        _compactPresentation = compact

        layoutRoot.SuspendLayout()
        Try
            prayerTable.Visible = Not compact
            pnlSmartContent.Visible = Not compact
            layoutRoot.RowStyles(3).Height = If(compact, 0.0F, layoutRoot.RowStyles(0).Height * 40.0F / 24.0F)
            layoutRoot.RowStyles(4).SizeType = If(compact, SizeType.Absolute, SizeType.Percent)
            layoutRoot.RowStyles(4).Height = If(compact, 0.0F, 100.0F)
        Finally
            layoutRoot.ResumeLayout()
        End Try

        ' Stopping first and then calling UpdateTimers leaves the rotation timer running only when
        ' not compact, visible and attached.
        contentRotationTimer.Stop()
        UpdateTimers()
    End Sub

    ''' <summary>
    ''' Matches cells to the prayer by position: the integer value of _nextPrayer must equal the
    ''' cell's index in Fajr, Sunrise, Dhuhr, Asr, Maghrib, Isha order. The active cell is blended
    ''' 12 percent toward the primary color. Every label in each cell gets a text color computed
    ''' against that cell's background.
    ''' </summary>
    Private Sub UpdatePrayerHighlight()
        If prayerTable Is Nothing Then Return
        Dim baseColor = VelratoWorkspaceThemeHelper.WindowColor
        Dim prayerIndex = 0
        For Each panel In {pnlFajr, pnlSunrise, pnlDhuhr, pnlAsr, pnlMaghrib, pnlIsha}
            Dim isActive = _nextPrayer.HasValue AndAlso CInt(_nextPrayer.Value) = prayerIndex
            panel.Appearance.BackColor = If(isActive,
                VelratoWorkspaceThemeHelper.Blend(baseColor, VelratoWorkspaceThemeHelper.PrimaryColor, 0.12F),
                baseColor)
            panel.Appearance.Options.UseBackColor = True
            For Each child As Control In panel.Controls
                Dim label = TryCast(child, LabelControl)
                If label IsNot Nothing Then
                    label.Appearance.ForeColor = If(isActive,
                        VelratoWorkspaceThemeHelper.GetAccentTextColor(panel.Appearance.BackColor, VelratoWorkspaceThemeHelper.PrimaryColor),
                        VelratoWorkspaceThemeHelper.GetTextColor(panel.Appearance.BackColor))
                    label.Appearance.Options.UseForeColor = True
                End If
            Next
            prayerIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' Recomputes every surface color from the theme helper, with warm and notice panels blended
    ''' toward goldenrod at 6 and 14 percent. The highlight is reapplied at the end because it
    ''' depends on the window color.
    ''' </summary>
    Private Sub ApplyTheme()
        If IsDisposed OrElse Disposing Then Return
        Dim controlColor = VelratoWorkspaceThemeHelper.ControlColor
        Dim windowColor = VelratoWorkspaceThemeHelper.WindowColor
        Dim warmPanelColor = VelratoWorkspaceThemeHelper.Blend(windowColor, Color.Goldenrod, 0.06F)
        Dim noticePanelColor = VelratoWorkspaceThemeHelper.Blend(windowColor, Color.Goldenrod, 0.14F)

        Appearance.BackColor = controlColor
        Appearance.Options.UseBackColor = True
        cardPanel.Appearance.BackColor = windowColor
        cardPanel.Appearance.Options.UseBackColor = True
        cardPanel.Appearance.BorderColor = VelratoWorkspaceThemeHelper.BorderColor
        cardPanel.Appearance.Options.UseBorderColor = True
        pnlHeader.Appearance.BackColor = windowColor
        pnlHeader.Appearance.Options.UseBackColor = True
        pnlSound.Appearance.BackColor = windowColor
        pnlSound.Appearance.Options.UseBackColor = True
        pnlNextPrayer.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(windowColor, VelratoWorkspaceThemeHelper.PrimaryColor, 0.08F)
        pnlNextPrayer.Appearance.Options.UseBackColor = True
        pnlSmartContent.Appearance.BackColor = warmPanelColor
        pnlSmartContent.Appearance.Options.UseBackColor = True
        pnlRotatingContent.Appearance.BackColor = warmPanelColor
        pnlRotatingContent.Appearance.Options.UseBackColor = True
        pnlActiveNotice.Appearance.BackColor = noticePanelColor
        pnlActiveNotice.Appearance.Options.UseBackColor = True

        ' Each label's text color is based on its parent's surface color. The next-prayer and date
        ' labels are then overridden with accent and muted colors.
        For Each label In {lblCity, lblDates, lblNextPrayer, lblNextPrayerTime, lblCountdown, lblSmartContent, lblActiveNotice}
            label.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(label.Parent))
            label.Appearance.Options.UseForeColor = True
        Next
        lblNextPrayer.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(pnlNextPrayer.Appearance.BackColor, VelratoWorkspaceThemeHelper.PrimaryColor)
        lblDates.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(windowColor)
        UpdatePrayerHighlight()
    End Sub

End Class
