' Chooses religious content and occasions for a given day from an offline package.
' GetCarouselItems is the common gate: it keeps only items that pass IsApprovedActiveContent and
' sorts them by Id. The daily pick and the Quran and devotional carousels all work from that same
' ordered list. ResolveOccasions looks up the package's Hijri record for the date once, tests each
' occasion rule against it with Matches, and turns each match into an occasion whose status
' depends on whether the rule needs moon-sighting confirmation. The public methods return Nothing
' or an empty list for a null package instead of throwing.
Imports System.Globalization

Public NotInheritable Class VelratoReligiousContentService
    Private Sub New()
    End Sub

    Public Shared Function SelectDailyContent(package As SilaReligiousPackage, value As Date) As SilaReligiousContentItem
        Dim items As List(Of SilaReligiousContentItem) = GetCarouselItems(package)
        ' With no approved content there is nothing to rotate, and the Mod below would divide by
        ' zero.
        If items.Count = 0 Then Return Nothing
        ' Rotates by day of year: with 5 items, day 32 gives (32 - 1) Mod 5 = 1, the second item.
        ' The index restarts at 0 on the first day of each year.
        Dim index As Integer = (value.Date.DayOfYear - 1) Mod items.Count
        Return items(index)
    End Function

    Public Shared Function GetCarouselItems(package As SilaReligiousPackage) As List(Of SilaReligiousContentItem)
        ' A null package or a null item list gives an empty list, which callers treat as no
        ' content.
        If package Is Nothing OrElse package.ContentItems Is Nothing Then Return New List(Of SilaReligiousContentItem)()
        ' Sorting by Id, ignoring case, makes the order independent of the package's item order,
        ' so the daily index picks the same item on every device.
        Return package.ContentItems _
            .Where(AddressOf IsApprovedActiveContent) _
            .OrderBy(Function(item) item.Id, StringComparer.OrdinalIgnoreCase) _
            .ToList()
    End Function

    ''' <summary>
    ''' Also takes "dua" items whose Id starts with "quran-", ignoring case: an item in category
    ''' "Dua" with Id "QURAN-12" is included. A null Id counts as empty and never matches.
    ''' </summary>
    Public Shared Function GetQuranCarouselItems(package As SilaReligiousPackage) As List(Of SilaReligiousContentItem)
        Return GetCarouselItems(package) _
            .Where(Function(item)
                       Return String.Equals(item.Category, "quran", StringComparison.OrdinalIgnoreCase) _
                           OrElse (String.Equals(item.Category, "dua", StringComparison.OrdinalIgnoreCase) AndAlso (If(item.Id, String.Empty)).StartsWith("quran-", StringComparison.OrdinalIgnoreCase))
                   End Function) _
            .ToList()
    End Function

    ''' <summary>
    ''' Keeps only "dhikr" and "hadith" items, ignoring case, in the Id order of the base list.
    ''' </summary>
    Public Shared Function GetDevotionalCarouselItems(package As SilaReligiousPackage) As List(Of SilaReligiousContentItem)
        Return GetCarouselItems(package) _
            .Where(Function(item)
                       Return String.Equals(item.Category, "dhikr", StringComparison.OrdinalIgnoreCase) _
                           OrElse String.Equals(item.Category, "hadith", StringComparison.OrdinalIgnoreCase)
                   End Function) _
            .ToList()
    End Function

    Public Shared Function ResolveOccasions(package As SilaReligiousPackage, value As Date) As List(Of SilaReligiousOccasion)
        Dim result As New List(Of SilaReligiousOccasion)()
        If package Is Nothing OrElse package.OccasionRules Is Nothing Then Return result

        ' Looked up once and shared by every rule. It is Nothing when the package has no record
        ' for the date, and then no HijriDate rule can match.
        Dim hijriDay As SilaReligiousHijriDay = FindHijriDay(package, value)
        For Each rule In package.OccasionRules
            ' Rules with a blank Id are skipped, as are the two weekly fasting reminder Ids in
            ' IsLegacyAdvanceReminder.
            If rule Is Nothing OrElse String.IsNullOrWhiteSpace(rule.Id) OrElse IsLegacyAdvanceReminder(rule.Id) Then Continue For
            If Not Matches(rule, value.Date, hijriDay) Then Continue For

            ' A rule without confirmation is always Confirmed. A confirmation rule takes the Hijri
            ' record's status, or Moonspotting if there is no record, and then
            ' CanSendDefinitiveNotification is False.
            Dim status As SilaReligiousHijriStatus = If(rule.RequiresConfirmation AndAlso hijriDay IsNot Nothing, hijriDay.Status, If(rule.RequiresConfirmation, SilaReligiousHijriStatus.Moonspotting, SilaReligiousHijriStatus.Confirmed))
            result.Add(New SilaReligiousOccasion() With {
                .Id = rule.Id,
                .CaptionAr = rule.CaptionAr,
                .Status = status,
                .CanSendDefinitiveNotification = (Not rule.RequiresConfirmation) OrElse status = SilaReligiousHijriStatus.Confirmed,
                .Priority = rule.Priority
            })
        Next

        ' Higher Priority comes first, and ties are ordered by Id, ignoring case.
        Return result.OrderByDescending(Function(item) item.Priority).ThenBy(Function(item) item.Id, StringComparer.OrdinalIgnoreCase).ToList()
    End Function

    Public Shared Function FindHijriDay(package As SilaReligiousPackage, value As Date) As SilaReligiousHijriDay
        If package Is Nothing OrElse package.HijriDays Is Nothing Then Return Nothing
        ' The package's Date strings must use this exact invariant "yyyy-MM-dd" form. The
        ' comparison is ordinal, and if two records share a date the first one wins.
        Dim key As String = value.Date.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Return package.HijriDays.FirstOrDefault(Function(item) item IsNot Nothing AndAlso String.Equals(item.Date, key, StringComparison.Ordinal))
    End Function

    ''' <summary>
    ''' Dispatches on Kind, ignoring case. An unknown or null Kind matches nothing.
    ''' </summary>
    Private Shared Function Matches(rule As SilaReligiousOccasionRule, gregorianDate As Date, hijriDay As SilaReligiousHijriDay) As Boolean
        If String.Equals(rule.Kind, "Weekday", StringComparison.OrdinalIgnoreCase) Then
            ' Uses .NET DayOfWeek numbering, so the rule needs 0 for Sunday through 6 for
            ' Saturday.
            Return rule.DayOfWeek.HasValue AndAlso rule.DayOfWeek.Value = CInt(gregorianDate.DayOfWeek)
        End If

        If String.Equals(rule.Kind, "GregorianDate", StringComparison.OrdinalIgnoreCase) Then
            ' Matches the same month and day every Gregorian year, whatever the year.
            Return rule.Month.HasValue AndAlso rule.Day.HasValue AndAlso rule.Month.Value = gregorianDate.Month AndAlso rule.Day.Value = gregorianDate.Day
        End If

        If String.Equals(rule.Kind, "HijriDate", StringComparison.OrdinalIgnoreCase) Then
            ' Needs a Hijri record and a rule month of 1 to 12. The record's MonthNumber is used
            ' when it is valid; otherwise the month name is resolved. An unknown name resolves to
            ' 0, which can never equal a valid rule month.
            Return hijriDay IsNot Nothing AndAlso rule.Month.HasValue AndAlso rule.Day.HasValue _
                AndAlso rule.Month.Value >= 1 AndAlso rule.Month.Value <= 12 AndAlso rule.Day.Value = hijriDay.DayNumber _
                AndAlso rule.Month.Value = If(hijriDay.MonthNumber >= 1 AndAlso hijriDay.MonthNumber <= 12, hijriDay.MonthNumber, ResolveHijriMonthNumber(hijriDay.MonthAr))
        End If

        Return False
    End Function

    Private Shared Function ResolveHijriMonthNumber(monthAr As String) As Integer
        Dim value As String = If(monthAr, String.Empty).Trim()
        ' The twelve Hijri month names in calendar order. A trimmed exact match at position i
        ' returns i + 1, and no match returns 0.
        Dim months As String() = {"محرم", "صفر", "ربيع الأول", "ربيع الآخر", "جمادى الأولى", "جمادى الآخرة", "رجب", "شعبان", "رمضان", "شوال", "ذو القعدة", "ذو الحجة"}
        For index As Integer = 0 To months.Length - 1
            If String.Equals(months(index), value, StringComparison.OrdinalIgnoreCase) Then Return index + 1
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Also requires the reviewer and the approver to be different names, ignoring case, and an
    ''' approval timestamp. Items with a blank Id are dropped as well, which the Id ordering depends
    ''' on.
    ''' </summary>
    Private Shared Function IsApprovedActiveContent(item As SilaReligiousContentItem) As Boolean
        ' Only reviewed and approved content may leave the offline package
        ' and reach the religious carousel.
        Return item IsNot Nothing _
            AndAlso item.Active _
            AndAlso Not String.IsNullOrWhiteSpace(item.Id) _
            AndAlso Not String.IsNullOrWhiteSpace(item.TextAr) _
            AndAlso Not String.IsNullOrWhiteSpace(item.Source) _
            AndAlso Not String.IsNullOrWhiteSpace(item.Reference) _
            AndAlso Not String.IsNullOrWhiteSpace(item.ReviewedBy) _
            AndAlso Not String.IsNullOrWhiteSpace(item.ApprovedBy) _
            AndAlso Not String.Equals(item.ReviewedBy, item.ApprovedBy, StringComparison.OrdinalIgnoreCase) _
            AndAlso item.ApprovedUtc.HasValue
    End Function

    Private Shared Function IsLegacyAdvanceReminder(ruleId As String) As Boolean
        ' Matching ignores case, so these Ids are skipped in any casing.
        Return String.Equals(ruleId, "weekly-monday-fasting", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(ruleId, "weekly-thursday-fasting", StringComparison.OrdinalIgnoreCase)
    End Function

End Class
