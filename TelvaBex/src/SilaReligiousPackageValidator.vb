''' <summary>
''' Checks a religious data package and gathers every problem it finds as a list of readable
''' messages instead of stopping at the first one, so an empty list means the package passed.
''' Validate first requires a usable package, manifest, coverage window and city list, because every
''' later check reads the manifest dates and the city codes. Prayer days are then checked for each
''' distinct city against the manifest window, and per-day details are passed to
''' SilaReligiousCalendarValidator.ValidateDay. The private helpers then check Hijri days, content
''' items, occasion rules and reminder rules, each appending to the same shared errors list.
''' </summary>
Public NotInheritable Class SilaReligiousPackageValidator
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns at once with a single message when the package, manifest or city list is unusable or
    ''' the coverage is inverted, since the later checks depend on those values. Otherwise it
    ''' returns every message collected by the remaining checks.
    ''' </summary>
    Public Shared Function Validate(package As SilaReligiousPackage) As List(Of String)
        Dim errors As New List(Of String)()
        If package Is Nothing Then
            errors.Add("Package is required.")
            Return errors
        End If
        If package.Manifest Is Nothing Then
            errors.Add("Package manifest is required.")
            Return errors
        End If
        ' Only the date parts are compared, so times of day are ignored. A window that starts and
        ' ends on the same day is valid and covers one day.
        If package.Manifest.ValidFrom.Date > package.Manifest.ValidTo.Date Then
            errors.Add("Package coverage is invalid.")
            Return errors
        End If
        ' Unlike the inverted case, this does not return, so the rest of the package is still
        ' checked. A date difference of 430 passes even though it covers 431 days inclusive, and a
        ' difference of 431 fails.
        If (package.Manifest.ValidTo.Date - package.Manifest.ValidFrom.Date).TotalDays > 430 Then
            errors.Add("Package coverage exceeds the supported annual window.")
        End If
        If package.Cities Is Nothing OrElse package.Cities.Count = 0 Then
            errors.Add("At least one city is required.")
            Return errors
        End If

        ' Codes are compared ignoring case, so "ABC" and "abc" count as duplicates. A null or
        ' blank city is reported but never enters the set.
        Dim codes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each city As SilaReligiousCity In package.Cities
            If city Is Nothing OrElse String.IsNullOrWhiteSpace(city.Code) Then
                errors.Add("City code is required.")
            ElseIf Not codes.Add(city.Code) Then
                errors.Add("Duplicate city code " & city.Code & ".")
            End If
        Next

        ' Iterating the set rather than package.Cities checks each distinct code once, even if it
        ' was duplicated, and skips cities rejected above.
        For Each code As String In codes
            Dim days As List(Of SilaReligiousCalendarDay) = package.GetDays(code)
            ' Dates are truncated to the day before the lookup, so a stored time of day cannot
            ' cause a false missing-day report.
            Dim daySet As New HashSet(Of Date)(days.Select(Function(calendarDay As SilaReligiousCalendarDay) calendarDay.GregorianDate.Date))
            Dim cursor As Date = package.Manifest.ValidFrom.Date
            ' Walks every day of the inclusive window, so a three-day window makes three lookups.
            ' Each absent date adds its own message, which means a long gap produces many
            ' messages.
            Do While cursor <= package.Manifest.ValidTo.Date
                If Not daySet.Contains(cursor) Then errors.Add("Missing prayer day " & code & " " & cursor.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ".")
                cursor = cursor.AddDays(1)
            Loop
            ' Days outside the window are reported but are still passed to ValidateDay. Each
            ' message it returns is prefixed with the city code and date.
            For Each day As SilaReligiousCalendarDay In days
                If day.GregorianDate.Date < package.Manifest.ValidFrom.Date OrElse day.GregorianDate.Date > package.Manifest.ValidTo.Date Then
                    errors.Add("Prayer day outside package coverage " & code & " " & day.GregorianDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ".")
                End If
                For Each err As String In SilaReligiousCalendarValidator.ValidateDay(day)
                    errors.Add(code & " " & day.GregorianDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ": " & err)
                Next
            Next
        Next

        ' These checks run after the city checks, so their messages always follow the prayer-day
        ' messages in the list.
        ValidateHijriDays(package, errors)
        ValidateContent(package.ContentItems, errors)
        ValidateOccasionRules(package.OccasionRules, errors)
        ValidateReminderRules(package.ReminderRules, errors)

        Return errors
    End Function

    ''' <summary>
    ''' Hijri days are keyed only by their Gregorian date, not by city, so one entry covers a date
    ''' for the whole package.
    ''' </summary>
    Private Shared Sub ValidateHijriDays(package As SilaReligiousPackage, errors As List(Of String))
        Dim daySet As New HashSet(Of Date)()
        ' Strictness depends on the distribution status. Only a status equal to "Production",
        ' ignoring case, requires a month number on every day and full daily coverage.
        Dim production As Boolean = String.Equals(package.Manifest.DistributionStatus, "Production", StringComparison.OrdinalIgnoreCase)
        ' A missing HijriDays collection is treated as empty. In production it still fails through
        ' the coverage walk below.
        For Each hijriDay As SilaReligiousHijriDay In If(package.HijriDays, Enumerable.Empty(Of SilaReligiousHijriDay)())
            If hijriDay Is Nothing Then
                errors.Add("Hijri day is empty.")
                Continue For
            End If

            Dim gregorian As Date
            ' The date must be exactly year-month-day with hyphens. Anything else, including null,
            ' is reported and the entry is skipped entirely.
            If Not Date.TryParseExact(hijriDay.Date, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, gregorian) Then
                errors.Add("Hijri day Gregorian date is invalid: " & If(hijriDay.Date, String.Empty) & ".")
                Continue For
            End If

            gregorian = gregorian.Date
            ' A duplicate is reported but still checked below, so one faulty duplicate can add
            ' several messages.
            If Not daySet.Add(gregorian) Then
                errors.Add("Duplicate Hijri day " & gregorian.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ".")
            End If
            If gregorian < package.Manifest.ValidFrom.Date OrElse gregorian > package.Manifest.ValidTo.Date Then
                errors.Add("Hijri day outside package coverage " & gregorian.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ".")
            End If
            If hijriDay.DayNumber < 1 OrElse hijriDay.DayNumber > 30 OrElse hijriDay.YearNumber <= 0 OrElse String.IsNullOrWhiteSpace(hijriDay.MonthAr) Then
                errors.Add("Hijri display fields are invalid for " & gregorian.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ".")
            End If
            ' A month number of zero is accepted here as unset.
            If hijriDay.MonthNumber <> 0 AndAlso (hijriDay.MonthNumber < 1 OrElse hijriDay.MonthNumber > 12) Then
                errors.Add("Hijri month number is invalid for " & gregorian.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ".")
            End If
            ' In production zero is rejected as well, and a month such as 13 gets both this
            ' message and the one above.
            If production AndAlso (hijriDay.MonthNumber < 1 OrElse hijriDay.MonthNumber > 12) Then
                errors.Add("Production Hijri month number is required for " & gregorian.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ".")
            End If
            ' An enum field can hold any integer value, so the status is checked against the
            ' declared members.
            If Not [Enum].IsDefined(GetType(SilaReligiousHijriStatus), hijriDay.Status) Then
                errors.Add("Hijri confirmation status is invalid for " & gregorian.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ".")
            End If
        Next

        ' Outside production, gaps in Hijri coverage are allowed.
        If Not production Then Return

        Dim cursor As Date = package.Manifest.ValidFrom.Date
        Do While cursor <= package.Manifest.ValidTo.Date
            ' Only successfully parsed dates are in daySet, so an entry with an unparseable date
            ' leaves its day reported as missing.
            If Not daySet.Contains(cursor) Then
                errors.Add("Missing Hijri day " & cursor.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ".")
            End If
            cursor = cursor.AddDays(1)
        Loop
    End Sub

    Private Shared Sub ValidateContent(contentItems As IEnumerable(Of SilaReligiousContentItem), errors As List(Of String))
        Dim ids As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each item As SilaReligiousContentItem In If(contentItems, Enumerable.Empty(Of SilaReligiousContentItem)())
            ' An item with no usable id gets a single message and skips every other check, because
            ' the later messages need the id.
            If item Is Nothing Then
                errors.Add("Content item is empty.")
            ElseIf String.IsNullOrWhiteSpace(item.Id) Then
                errors.Add("Content item id is required.")
            Else
                ' A duplicate id is reported, but the item is still checked, so both copies must
                ' carry complete metadata.
                If Not ids.Add(item.Id) Then errors.Add("Duplicate content item " & item.Id & ".")
                ' An inactive item only needs a unique, non-blank id.
                If item.Active Then
                    If String.IsNullOrWhiteSpace(item.TextAr) OrElse String.IsNullOrWhiteSpace(item.Source) OrElse String.IsNullOrWhiteSpace(item.Reference) Then
                        errors.Add("Active content item " & item.Id & " has incomplete text or source metadata.")
                    End If
                    ' Hadith metadata must be complete once the category is hadith or either
                    ' hadith field is set. For example, setting only a grade makes a reference
                    ' required too.
                    Dim hasHadithMetadata As Boolean = Not String.IsNullOrWhiteSpace(item.HadithReference) OrElse Not String.IsNullOrWhiteSpace(item.HadithGrade)
                    If String.Equals(item.Category, "hadith", StringComparison.OrdinalIgnoreCase) OrElse hasHadithMetadata Then
                        If String.IsNullOrWhiteSpace(item.HadithReference) OrElse String.IsNullOrWhiteSpace(item.HadithGrade) Then errors.Add("Active content item " & item.Id & " requires hadith reference and grade metadata.")
                    End If
                    ' The difference check runs only when both names are present, and it ignores
                    ' case, so the same name written in a different case still fails.
                    If String.IsNullOrWhiteSpace(item.ReviewedBy) OrElse String.IsNullOrWhiteSpace(item.ApprovedBy) Then
                        errors.Add("Active content item " & item.Id & " requires reviewer and approver.")
                    ElseIf String.Equals(item.ReviewedBy, item.ApprovedBy, StringComparison.OrdinalIgnoreCase) Then
                        errors.Add("Active content item " & item.Id & " reviewer and approver must be different.")
                    End If
                    If Not item.ApprovedUtc.HasValue Then errors.Add("Active content item " & item.Id & " approval timestamp is required.")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Kind must be one of three names, ignoring case. Anything else, including null, is reported
    ''' as unsupported.
    ''' </summary>
    Private Shared Sub ValidateOccasionRules(rules As IEnumerable(Of SilaReligiousOccasionRule), errors As List(Of String))
        Dim ids As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each rule As SilaReligiousOccasionRule In If(rules, Enumerable.Empty(Of SilaReligiousOccasionRule)())
            If rule Is Nothing Then
                errors.Add("Occasion rule is empty.")
            ElseIf String.IsNullOrWhiteSpace(rule.Id) Then
                errors.Add("Occasion rule id is required.")
            Else
                If Not ids.Add(rule.Id) Then errors.Add("Duplicate occasion rule " & rule.Id & ".")
                If String.IsNullOrWhiteSpace(rule.CaptionAr) Then errors.Add("Occasion rule " & rule.Id & " caption is required.")
                If String.Equals(rule.Kind, "Weekday", StringComparison.OrdinalIgnoreCase) Then
                    ' Weekday values run from 0 to 6, and a missing value is as invalid as one out
                    ' of range.
                    If Not rule.DayOfWeek.HasValue OrElse rule.DayOfWeek.Value < 0 OrElse rule.DayOfWeek.Value > 6 Then errors.Add("Occasion rule " & rule.Id & " weekday is invalid.")
                ElseIf String.Equals(rule.Kind, "GregorianDate", StringComparison.OrdinalIgnoreCase) Then
                    If Not IsValidMonthDay(rule.Month, rule.Day, False) Then errors.Add("Occasion rule " & rule.Id & " Gregorian date is invalid.")
                ElseIf String.Equals(rule.Kind, "HijriDate", StringComparison.OrdinalIgnoreCase) Then
                    If Not IsValidMonthDay(rule.Month, rule.Day, True) Then errors.Add("Occasion rule " & rule.Id & " Hijri date is invalid.")
                    If Not rule.RequiresConfirmation Then errors.Add("Occasion rule " & rule.Id & " requires lunar confirmation policy.")
                Else
                    errors.Add("Occasion rule " & rule.Id & " kind is unsupported.")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies the same id, caption and kind rules as ValidateOccasionRules, plus limits on lead
    ''' days, offset and anchor prayer.
    ''' </summary>
    Private Shared Sub ValidateReminderRules(rules As IEnumerable(Of SilaReligiousAdvanceReminderRule), errors As List(Of String))
        Dim ids As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each rule As SilaReligiousAdvanceReminderRule In If(rules, Enumerable.Empty(Of SilaReligiousAdvanceReminderRule)())
            If rule Is Nothing Then
                errors.Add("Advance reminder rule is empty.")
            ElseIf String.IsNullOrWhiteSpace(rule.Id) Then
                errors.Add("Advance reminder rule id is required.")
            Else
                If Not ids.Add(rule.Id) Then errors.Add("Duplicate advance reminder rule " & rule.Id & ".")
                If String.IsNullOrWhiteSpace(rule.CaptionAr) Then errors.Add("Advance reminder rule " & rule.Id & " caption is required.")
                ' Lead time runs from 1 to 30 days inclusive, so both 0 and 31 are rejected.
                If rule.DaysBefore < 1 OrElse rule.DaysBefore > 30 Then errors.Add("Advance reminder rule " & rule.Id & " lead days are invalid.")
                ' The offset can move the reminder by at most 720 minutes, which is twelve hours,
                ' in either direction. Both -720 and 720 are accepted.
                If rule.OffsetMinutes < -720 OrElse rule.OffsetMinutes > 720 Then errors.Add("Advance reminder rule " & rule.Id & " offset is invalid.")
                ' Enum.TryParse also accepts numeric text such as "42", so the IsDefined check is
                ' what rejects numbers that name no member.
                Dim parsedAnchor As SilaReligiousPrayerName
                ' The anchor is trimmed and parsed ignoring case. The parsed value must also be a
                ' declared prayer, and is otherwise discarded.
                If String.IsNullOrWhiteSpace(rule.AnchorPrayer) OrElse Not [Enum].TryParse(Of SilaReligiousPrayerName)(rule.AnchorPrayer.Trim(), True, parsedAnchor) OrElse Not [Enum].IsDefined(GetType(SilaReligiousPrayerName), parsedAnchor) Then
                    errors.Add("Advance reminder rule " & rule.Id & " anchor prayer is invalid.")
                End If
                If String.Equals(rule.Kind, "Weekday", StringComparison.OrdinalIgnoreCase) Then
                    If Not rule.DayOfWeek.HasValue OrElse rule.DayOfWeek.Value < 0 OrElse rule.DayOfWeek.Value > 6 Then errors.Add("Advance reminder rule " & rule.Id & " weekday is invalid.")
                ElseIf String.Equals(rule.Kind, "GregorianDate", StringComparison.OrdinalIgnoreCase) Then
                    If Not IsValidMonthDay(rule.Month, rule.Day, False) Then errors.Add("Advance reminder rule " & rule.Id & " Gregorian date is invalid.")
                ElseIf String.Equals(rule.Kind, "HijriDate", StringComparison.OrdinalIgnoreCase) Then
                    If Not IsValidMonthDay(rule.Month, rule.Day, True) Then errors.Add("Advance reminder rule " & rule.Id & " Hijri date is invalid.")
                    If Not rule.RequiresConfirmation Then errors.Add("Advance reminder rule " & rule.Id & " requires lunar confirmation policy.")
                Else
                    errors.Add("Advance reminder rule " & rule.Id & " kind is unsupported.")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns False for a missing month or day, a month outside 1 to 12, or a day below 1. The
    ''' month check must come first because DateTime.DaysInMonth throws for an out-of-range month.
    ''' </summary>
    Private Shared Function IsValidMonthDay(monthValue As Integer?, dayValue As Integer?, hijri As Boolean) As Boolean
        If Not monthValue.HasValue OrElse Not dayValue.HasValue OrElse monthValue.Value < 1 OrElse monthValue.Value > 12 OrElse dayValue.Value < 1 Then Return False
        ' Every Hijri month allows up to 30 days, so month 12 day 30 passes whatever the actual
        ' lunar month length.
        If hijri Then Return dayValue.Value <= 30
        ' Year 2000 is a leap year, so month 2 day 29 passes because DaysInMonth returns 29, while
        ' day 30 fails. Month 4 day 31 fails against 30.
        Return dayValue.Value <= DateTime.DaysInMonth(2000, monthValue.Value)
    End Function
End Class
