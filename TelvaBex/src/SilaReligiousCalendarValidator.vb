' Checks prayer calendar data and reports every problem it finds as a readable message, rather
' than stopping at the first failure. ValidateCalendar checks a whole year for one city: it
' compares the supplied days against the list GetExpectedDates builds, reports missing,
' out-of-year and duplicate dates, then runs ValidateDay on each day and prefixes that day's
' messages with its date. An empty result list means no rule was broken.
Imports System.Globalization
Imports System.Linq

''' <summary>
''' Validates religious prayer calendar data before it is used by the UI.
''' </summary>
Public NotInheritable Class SilaReligiousCalendarValidator
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns early only when there is nothing further to check: a null day, or missing Times.
    ''' Otherwise the messages add up, so one day can produce several.
    ''' </summary>
    Public Shared Function ValidateDay(day As SilaReligiousCalendarDay) As List(Of String)
        Dim errors As New List(Of String)()

        If day Is Nothing Then
            errors.Add("Day is required.")
            Return errors
        End If

        If String.IsNullOrWhiteSpace(day.CityCode) Then
            errors.Add("CityCode is required.")
        End If

        If day.GregorianDate = Date.MinValue Then
            errors.Add("GregorianDate is required.")
        End If

        If day.Times Is Nothing Then
            errors.Add("Prayer times are required.")
            Return errors
        End If

        ' Lists the six daily times in the order they must occur, so one pass over the array can
        ' check both the range and the order.
        Dim ordered = New KeyValuePair(Of String, TimeSpan)() {
            New KeyValuePair(Of String, TimeSpan)("Fajr", day.Times.Fajr),
            New KeyValuePair(Of String, TimeSpan)("Sunrise", day.Times.Sunrise),
            New KeyValuePair(Of String, TimeSpan)("Dhuhr", day.Times.Dhuhr),
            New KeyValuePair(Of String, TimeSpan)("Asr", day.Times.Asr),
            New KeyValuePair(Of String, TimeSpan)("Maghrib", day.Times.Maghrib),
            New KeyValuePair(Of String, TimeSpan)("Isha", day.Times.Isha)}

        For i As Integer = 0 To ordered.Length - 1
            ' Each time must lie in [00:00, 24:00). A value of exactly one day is rejected, as is
            ' any negative value.
            If ordered(i).Value < TimeSpan.Zero OrElse ordered(i).Value >= TimeSpan.FromDays(1) Then
                errors.Add(ordered(i).Key & " must be inside the Gregorian day.")
            End If

            ' Order is strict, so equal neighbours fail. For example, Dhuhr 12:30 and Asr 12:30
            ' give "Asr must be later than Dhuhr.".
            If i > 0 AndAlso ordered(i).Value <= ordered(i - 1).Value Then
                errors.Add(ordered(i).Key & " must be later than " & ordered(i - 1).Key & ".")
            End If
        Next

        ' Both checks run only when the optional time is present. Imsak must be strictly before
        ' Fajr, while Keroob may equal Maghrib.
        If day.Times.Imsak.HasValue AndAlso day.Times.Imsak.Value >= day.Times.Fajr Then
            errors.Add("Imsak must be earlier than Fajr.")
        End If

        If day.Times.Keroob.HasValue AndAlso day.Times.Keroob.Value > day.Times.Maghrib Then
            errors.Add("Keroob must not be later than Maghrib.")
        End If

        Return errors
    End Function

    ''' <summary>
    ''' Messages come in a fixed sequence: missing dates in calendar order, then per-date year and
    ''' duplicate problems, then per-day city and rule problems.
    ''' </summary>
    Public Shared Function ValidateCalendar(cityCode As String, calendarYear As Integer, days As IEnumerable(Of SilaReligiousCalendarDay)) As List(Of String)
        Dim errors As New List(Of String)()
        ' A null sequence counts as empty and null entries are dropped, so the null-day branch in
        ' ValidateDay is never reached from here.
        Dim list = If(days Is Nothing, Enumerable.Empty(Of SilaReligiousCalendarDay)(), days).Where(Function(day) day IsNot Nothing).ToList()
        ' Throws ArgumentOutOfRangeException for a year outside 1900–2200, so the whole validation
        ' fails instead of returning messages.
        Dim expectedDates = GetExpectedDates(calendarYear)
        ' Groups on the date part only, so two entries on the same day with different times of day
        ' still count as duplicates.
        Dim byDate = list.GroupBy(Function(day) day.GregorianDate.Date).
            ToDictionary(Function(group) group.Key, Function(group) group.ToList())

        For Each expected In expectedDates
            If Not byDate.ContainsKey(expected) Then
                errors.Add("Missing Gregorian date " & expected.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & ".")
            End If
        Next

        For Each pair In byDate
            Dim dateValue = pair.Key
            If dateValue.Year <> calendarYear Then
                errors.Add("Date outside calendar year " & dateValue.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & ".")
            End If

            If pair.Value.Count > 1 Then
                errors.Add("Duplicate Gregorian date " & dateValue.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & ".")
            End If
        Next

        ' Duplicate days are each checked here, so their messages can appear more than once. The
        ' city comparison ignores case.
        For Each day In list
            If Not String.Equals(day.CityCode, cityCode, StringComparison.OrdinalIgnoreCase) Then
                errors.Add("Unexpected CityCode on " & day.GregorianDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & ".")
            End If

            For Each ruleError In ValidateDay(day)
                errors.Add(day.GregorianDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & ": " & ruleError)
            Next
        Next

        Return errors
    End Function

    ''' <summary>
    ''' Returns one midnight Date for every day of the year: 365 entries, or 366 in a leap year such
    ''' as 2024.
    ''' </summary>
    Public Shared Function GetExpectedDates(calendarYear As Integer) As List(Of Date)
        If calendarYear < 1900 OrElse calendarYear > 2200 Then
            Throw New ArgumentOutOfRangeException(NameOf(calendarYear))
        End If

        Dim result As New List(Of Date)()
        Dim current As New Date(calendarYear, 1, 1)
        Dim [next] As Date = current.AddYears(1)
        Do While current < [next]
            result.Add(current)
            current = current.AddDays(1)
        Loop

        Return result
    End Function
End Class
