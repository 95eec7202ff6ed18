' Works out which advance reminders to show for a city on a given day from the package's calendar,
' Hijri data and reminder rules. ResolveForSourceDate builds every reminder whose rule targets a
' date a set number of days after the source date. Each reminder window starts at an anchor prayer
' time plus an offset and ends at the next midnight, with all times fixed at the LibyaOffset of
' +02:00. Resolve uses the date of the given moment as the source date and keeps only the
' reminders whose window contains that moment.
Imports System.Linq

''' <summary>
''' Resolves configured advance reminders from local Gregorian sources.
''' </summary>
Public NotInheritable Class SilaReligiousReminderResolver
    Private Shared ReadOnly LibyaOffset As TimeSpan = TimeSpan.FromHours(2)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The date comes from libyaNow in its own offset, so the caller should pass a value already at
    ''' +02:00. The window test is half-open: active at StartsAt, gone at EndsAt.
    ''' </summary>
    Public Shared Function Resolve(package As SilaReligiousPackage, cityCode As String, libyaNow As DateTimeOffset) As List(Of SilaReligiousAdvanceReminder)
        Return ResolveForSourceDate(package, cityCode, libyaNow.Date).
            Where(Function(item) libyaNow >= item.StartsAt AndAlso libyaNow < item.EndsAt).
            ToList()
    End Function

    ''' <summary>
    ''' Returns an empty list when the package, city or source day is unusable. The source day must
    ''' exist because its prayer times set each window's start.
    ''' </summary>
    Public Shared Function ResolveForSourceDate(package As SilaReligiousPackage, cityCode As String, sourceDate As Date) As List(Of SilaReligiousAdvanceReminder)
        Dim result As New List(Of SilaReligiousAdvanceReminder)()

        If package Is Nothing OrElse String.IsNullOrWhiteSpace(cityCode) Then
            Return result
        End If

        Dim day As SilaReligiousCalendarDay = package.FindDay(cityCode, sourceDate.Date)
        If day Is Nothing OrElse day.Times Is Nothing Then
            Return result
        End If

        For Each rule In EffectiveRules(package)
            ' A rule is skipped if it has no Id or if DaysBefore is zero or negative, because a
            ' reminder may only point at a later date.
            If rule Is Nothing OrElse String.IsNullOrWhiteSpace(rule.Id) OrElse rule.DaysBefore <= 0 Then
                Continue For
            End If

            ' For example, with fasting-monday and a Sunday source date, the target is Monday. The
            ' Weekday kind matches, so the window runs from Sunday's Asr plus 30 minutes until
            ' Monday 00:00 +02:00.
            Dim targetDate As Date = sourceDate.Date.AddDays(rule.DaysBefore)
            Dim hijriDay As SilaReligiousHijriDay = VelratoReligiousContentService.FindHijriDay(package, targetDate)
            Dim prayer As SilaReligiousPrayerName
            ' A rule whose anchor prayer name does not parse is skipped silently, even when its
            ' date matches.
            If Not Matches(rule, targetDate, hijriDay) OrElse Not TryResolvePrayer(rule.AnchorPrayer, prayer) Then
                Continue For
            End If

            Dim startsAt As DateTimeOffset = AtLibyaTime(sourceDate.Date, day.Times.GetValue(prayer)).AddMinutes(rule.OffsetMinutes)
            Dim endsAt As DateTimeOffset = AtLibyaTime(sourceDate.Date.AddDays(1), TimeSpan.Zero)
            ' When confirmation is needed, an Expected Hijri status shows the reminder as expected
            ' but without notification, and only Confirmed allows notification. With no Hijri day,
            ' both flags are false. Rules that need no confirmation can always notify.
            Dim isExpected As Boolean = rule.RequiresConfirmation AndAlso hijriDay IsNot Nothing AndAlso hijriDay.Status = SilaReligiousHijriStatus.Expected
            Dim canNotify As Boolean = Not rule.RequiresConfirmation OrElse (hijriDay IsNot Nothing AndAlso hijriDay.Status = SilaReligiousHijriStatus.Confirmed)

            result.Add(New SilaReligiousAdvanceReminder() With {
                .RuleId = rule.Id,
                .CaptionAr = rule.CaptionAr,
                .TargetDate = targetDate,
                .StartsAt = startsAt,
                .EndsAt = endsAt,
                .CanNotify = canNotify,
                .IsExpected = isExpected,
                .Priority = rule.Priority})
        Next

        ' Higher Priority comes first, and ties are broken by RuleId ignoring case, so the output
        ' order does not depend on rule order.
        Return result.OrderByDescending(Function(item) item.Priority).ThenBy(Function(item) item.RuleId, StringComparer.OrdinalIgnoreCase).ToList()
    End Function

    ''' <summary>
    ''' The package's own rules win whenever at least one exists. Otherwise two built-in weekday
    ''' rules apply, each firing the day before, 30 minutes after Asr, at priority 20.
    ''' </summary>
    Private Shared Function EffectiveRules(package As SilaReligiousPackage) As IEnumerable(Of SilaReligiousAdvanceReminderRule)
        If package.ReminderRules IsNot Nothing AndAlso package.ReminderRules.Count > 0 Then
            Return package.ReminderRules
        End If

        Return New SilaReligiousAdvanceReminderRule() {
            New SilaReligiousAdvanceReminderRule() With {
                .Id = "fasting-monday",
                .CaptionAr = "تذكير بصيام يوم الاثنين",
                .Kind = "Weekday",
                .DayOfWeek = CInt(DayOfWeek.Monday),
                .DaysBefore = 1,
                .AnchorPrayer = "Asr",
                .OffsetMinutes = 30,
                .RequiresConfirmation = False,
                .Priority = 20},
            New SilaReligiousAdvanceReminderRule() With {
                .Id = "fasting-thursday",
                .CaptionAr = "تذكير بصيام يوم الخميس",
                .Kind = "Weekday",
                .DayOfWeek = CInt(DayOfWeek.Thursday),
                .DaysBefore = 1,
                .AnchorPrayer = "Asr",
                .OffsetMinutes = 30,
                .RequiresConfirmation = False,
                .Priority = 20}
        }
    End Function

    ''' <summary>
    ''' Kind is compared ignoring case, and an unknown Kind never matches. Weekday compares against
    ''' the DayOfWeek numbering, where Sunday is 0. HijriDate needs a Hijri day for the target date.
    ''' </summary>
    Private Shared Function Matches(rule As SilaReligiousAdvanceReminderRule, targetDate As Date, hijriDay As SilaReligiousHijriDay) As Boolean
        If String.Equals(rule.Kind, "Weekday", StringComparison.OrdinalIgnoreCase) Then
            Return rule.DayOfWeek.HasValue AndAlso rule.DayOfWeek.Value = CInt(targetDate.DayOfWeek)
        End If

        If String.Equals(rule.Kind, "GregorianDate", StringComparison.OrdinalIgnoreCase) Then
            Return rule.Month.HasValue AndAlso rule.Day.HasValue AndAlso rule.Month.Value = targetDate.Month AndAlso rule.Day.Value = targetDate.Day
        End If

        If String.Equals(rule.Kind, "HijriDate", StringComparison.OrdinalIgnoreCase) Then
            Return hijriDay IsNot Nothing AndAlso rule.Month.HasValue AndAlso rule.Day.HasValue AndAlso rule.Month.Value = hijriDay.MonthNumber AndAlso rule.Day.Value = hijriDay.DayNumber
        End If

        Return False
    End Function

    Private Shared Function TryResolvePrayer(value As String, ByRef prayer As SilaReligiousPrayerName) As Boolean
        ' Trims the value and matches the enum name ignoring case. A null value becomes empty,
        ' which fails to parse.
        Return [Enum].TryParse((If(value, String.Empty)).Trim(), True, prayer)
    End Function

    Private Shared Function AtLibyaTime(dateValue As Date, timeValue As TimeSpan) As DateTimeOffset
        ' Only the hours, minutes and seconds of the TimeSpan are used. The validator keeps prayer
        ' times under one day, so no whole days are lost for validated data.
        Return New DateTimeOffset(dateValue.Year, dateValue.Month, dateValue.Day, timeValue.Hours, timeValue.Minutes, timeValue.Seconds, LibyaOffset)
    End Function
End Class
