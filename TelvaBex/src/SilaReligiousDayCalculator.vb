' Turns a calendar day's stored times of day into concrete instants and answers two questions:
' which notified prayer comes next, and which displayed period the clock is in. AtLocalTime joins
' each day's date and time under the caller's current offset, so every comparison uses that one
' offset. GetNextPrayer scans today and then falls back to tomorrow's Fajr. GetDisplayPeriod
' merges yesterday, today and tomorrow into one sorted timeline. Captions come from
' GetPrayerCaption, which names Dhuhr by weekday.
Option Strict On
Option Explicit On

Public NotInheritable Class SilaReligiousDayCalculator
    ''' <summary>
    ''' Sunrise is included here so the display timeline has a boundary between Fajr and Dhuhr.
    ''' NotificationPrayers leaves it out, so Sunrise is never returned as the next prayer.
    ''' </summary>
    Private Shared ReadOnly DisplayEvents() As SilaReligiousPrayerName = {
        SilaReligiousPrayerName.Fajr,
        SilaReligiousPrayerName.Sunrise,
        SilaReligiousPrayerName.Dhuhr,
        SilaReligiousPrayerName.Asr,
        SilaReligiousPrayerName.Maghrib,
        SilaReligiousPrayerName.Isha
    }

    Private Shared ReadOnly NotificationPrayers() As SilaReligiousPrayerName = {
        SilaReligiousPrayerName.Fajr,
        SilaReligiousPrayerName.Dhuhr,
        SilaReligiousPrayerName.Asr,
        SilaReligiousPrayerName.Maghrib,
        SilaReligiousPrayerName.Isha
    }

    ''' <summary>
    ''' The private constructor prevents instances, since every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function GetNextPrayer(ByVal today As SilaReligiousCalendarDay,
                                         ByVal tomorrow As SilaReligiousCalendarDay,
                                         ByVal nowValue As DateTimeOffset) As SilaReligiousNextPrayer
        If today Is Nothing OrElse today.Times Is Nothing Then Return Nothing

        ' The first prayer at or after now wins, which relies on the array order and on the day's
        ' times rising. Example: at 13:00 with Dhuhr at 12:10 and Asr at 15:30, the result is Asr
        ' with IsTomorrow False.
        For Each prayer In NotificationPrayers
            Dim occurrence = AtLocalTime(today.GregorianDate, today.Times.GetValue(prayer), nowValue.Offset)
            If occurrence >= nowValue Then Return CreateResult(prayer, occurrence, False)
        Next

        ' Tomorrow must be exactly the day after today. A stale or skipped record gives Nothing
        ' rather than a distant Fajr.
        If tomorrow Is Nothing OrElse tomorrow.Times Is Nothing OrElse
           tomorrow.GregorianDate.Date <> today.GregorianDate.Date.AddDays(1) Then
            Return Nothing
        End If

        Dim tomorrowFajr = AtLocalTime(tomorrow.GregorianDate, tomorrow.Times.Fajr, nowValue.Offset)
        Return CreateResult(SilaReligiousPrayerName.Fajr, tomorrowFajr, True)
    End Function

    Public Shared Function GetDisplayPeriod(ByVal yesterday As SilaReligiousCalendarDay,
                                            ByVal today As SilaReligiousCalendarDay,
                                            ByVal tomorrow As SilaReligiousCalendarDay,
                                            ByVal nowValue As DateTimeOffset) As SilaReligiousDisplayPeriod
        If today Is Nothing OrElse today.Times Is Nothing Then Return Nothing

        Dim occurrences As New List(Of KeyValuePair(Of SilaReligiousPrayerName, DateTimeOffset))()
        ' Yesterday covers the hours after midnight, before today's Fajr, which fall after
        ' yesterday's Isha. Tomorrow supplies a next event after today's Isha. A missing neighbour
        ' day is skipped.
        AddDisplayOccurrences(occurrences, yesterday, nowValue.Offset)
        AddDisplayOccurrences(occurrences, today, nowValue.Offset)
        AddDisplayOccurrences(occurrences, tomorrow, nowValue.Offset)
        ' List.Sort is not stable, so events at the same instant may end up in either order.
        occurrences.Sort(Function(left, right) DateTimeOffset.Compare(left.Value, right.Value))

        ' currentIndex ends as the last event at or before now, or stays -1 when now precedes
        ' every event.
        Dim currentIndex As Integer = -1
        For index = 0 To occurrences.Count - 1
            If occurrences(index).Value <= nowValue Then
                currentIndex = index
            Else
                Exit For
            End If
        Next

        ' Nothing is returned when now falls before the first event or at or after the last one.
        If currentIndex < 0 OrElse currentIndex + 1 >= occurrences.Count Then Return Nothing

        Dim current = occurrences(currentIndex)
        Dim nextPeriod = occurrences(currentIndex + 1)
        Dim interval = nextPeriod.Value - current.Value
        If interval <= TimeSpan.Zero Then Return Nothing

        ' The period splits at its midpoint. For Asr at 15:30 and Maghrib at 18:10, the boundary
        ' is 16:50. At 16:00 the mode is CurrentPeriod with 30 minutes elapsed since Asr. At 17:30
        ' the mode is NextPeriod with 40 minutes left until Maghrib.
        Dim boundary = current.Value.AddTicks(interval.Ticks \ 2)
        Dim mode = If(nowValue < boundary,
                      SilaReligiousDisplayPeriodMode.CurrentPeriod,
                      SilaReligiousDisplayPeriodMode.NextPeriod)
        Dim duration = If(mode = SilaReligiousDisplayPeriodMode.CurrentPeriod,
                          nowValue - current.Value,
                          nextPeriod.Value - nowValue)

        If duration < TimeSpan.Zero Then duration = TimeSpan.Zero
        Return New SilaReligiousDisplayPeriod With {
            .CurrentEvent = current.Key,
            .CurrentOccursAt = current.Value,
            .NextEvent = nextPeriod.Key,
            .NextOccursAt = nextPeriod.Value,
            .CurrentCaption = GetPrayerCaption(current.Key, current.Value.Date),
            .NextCaption = GetPrayerCaption(nextPeriod.Key, nextPeriod.Value.Date),
            .Mode = mode,
            .DisplayDuration = duration
        }
    End Function

    Public Shared Function GetDhuhrCaption(ByVal value As DateTime) As String
        ' Only Dhuhr varies by weekday: the Friday caption on Fridays, the ordinary Dhuhr caption
        ' on other days.
        Return If(value.DayOfWeek = DayOfWeek.Friday, "الجمعة", "الظهر")
    End Function

    Public Shared Function GetPrayerCaption(ByVal prayer As SilaReligiousPrayerName,
                                            ByVal value As DateTime) As String
        Select Case prayer
            Case SilaReligiousPrayerName.Fajr : Return "الفجر"
            Case SilaReligiousPrayerName.Sunrise : Return "الشروق"
            Case SilaReligiousPrayerName.Dhuhr : Return GetDhuhrCaption(value)
            Case SilaReligiousPrayerName.Asr : Return "العصر"
            Case SilaReligiousPrayerName.Maghrib : Return "المغرب"
            Case SilaReligiousPrayerName.Isha : Return "العشاء"
            ' Any enum value other than the six display events throws.
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(prayer))
        End Select
    End Function

    Private Shared Function CreateResult(ByVal prayer As SilaReligiousPrayerName,
                                         ByVal occurrence As DateTimeOffset,
                                         ByVal isTomorrow As Boolean) As SilaReligiousNextPrayer
        Return New SilaReligiousNextPrayer With {
            .Prayer = prayer,
            .OccursAt = occurrence,
            .IsTomorrow = isTomorrow,
            .DisplayCaption = GetPrayerCaption(prayer, occurrence.Date)
        }
    End Function

    Private Shared Function AtLocalTime(ByVal value As DateTime,
                                        ByVal timeValue As TimeSpan,
                                        ByVal offset As TimeSpan) As DateTimeOffset
        ' Setting the kind to Unspecified lets the DateTimeOffset constructor accept any offset,
        ' since a Utc or Local kind with a mismatched offset would throw. A time of day of 24
        ' hours or more rolls into the following date.
        Return New DateTimeOffset(DateTime.SpecifyKind(value.Date.Add(timeValue), DateTimeKind.Unspecified), offset)
    End Function

    ''' <summary>
    ''' Appends six entries for each non-null day in DisplayEvents order; a day without Times adds
    ''' nothing.
    ''' </summary>
    Private Shared Sub AddDisplayOccurrences(ByVal occurrences As List(Of KeyValuePair(Of SilaReligiousPrayerName, DateTimeOffset)),
                                             ByVal day As SilaReligiousCalendarDay,
                                             ByVal offset As TimeSpan)
        If day Is Nothing OrElse day.Times Is Nothing Then Return
        For Each prayer In DisplayEvents
            occurrences.Add(
                New KeyValuePair(Of SilaReligiousPrayerName, DateTimeOffset)(
                    prayer,
                    AtLocalTime(day.GregorianDate, day.Times.GetValue(prayer), offset)))
        Next
    End Sub
End Class
