' Defines JSON-bound records for religious content items, occasion rules and advance reminder
' rules, plus an in-memory package that groups a manifest with lists of cities, calendar days,
' Hijri days, content and rules. The package's constructor swaps any null collection for an empty
' one, so its properties never hand back Nothing. Calendar days are stored in a dictionary under
' composite keys made by BuildDayKey. Whoever fills that dictionary must build keys with the same
' function, or FindDay will not find the entries. GetDays ignores the keys and filters by each
' day's own city code.
Imports System.Collections.Generic
Imports System.Globalization
Imports Newtonsoft.Json

''' <summary>
''' Newtonsoft maps each property from the camelCase name in its attribute. RepeatCount and
''' ApprovedUtc are nullable, so an absent field stays Nothing rather than becoming zero or a
''' minimum date. Active is a plain Boolean, so an absent field reads as False.
''' </summary>
Public NotInheritable Class SilaReligiousContentItem
    <JsonProperty("id")>
    Public Property Id As String

    <JsonProperty("category")>
    Public Property Category As String

    <JsonProperty("textAr")>
    Public Property TextAr As String

    <JsonProperty("repeatCount")>
    Public Property RepeatCount As Integer?

    <JsonProperty("source")>
    Public Property Source As String

    <JsonProperty("reference")>
    Public Property Reference As String

    <JsonProperty("references")>
    Public Property References As List(Of String)

    <JsonProperty("hadithReference")>
    Public Property HadithReference As String

    <JsonProperty("hadithGrade")>
    Public Property HadithGrade As String

    <JsonProperty("reviewedBy")>
    Public Property ReviewedBy As String

    <JsonProperty("approvedBy")>
    Public Property ApprovedBy As String

    <JsonProperty("approvedUtc")>
    Public Property ApprovedUtc As DateTimeOffset?

    <JsonProperty("active")>
    Public Property Active As Boolean
End Class

''' <summary>
''' Month, Day and DayOfWeek are nullable so a rule can leave any of them unset. How they combine
''' with Kind is left to the code that evaluates the rule.
''' </summary>
Public NotInheritable Class SilaReligiousOccasionRule
    <JsonProperty("id")>
    Public Property Id As String

    <JsonProperty("captionAr")>
    Public Property CaptionAr As String

    <JsonProperty("kind")>
    Public Property Kind As String

    <JsonProperty("month")>
    Public Property Month As Integer?

    <JsonProperty("day")>
    Public Property Day As Integer?

    <JsonProperty("dayOfWeek")>
    Public Property DayOfWeek As Integer?

    <JsonProperty("requiresConfirmation")>
    Public Property RequiresConfirmation As Boolean

    <JsonProperty("priority")>
    Public Property Priority As Integer
End Class

''' <summary>
''' Extends the occasion rule shape with a lead time and a prayer anchor. DaysBefore and
''' OffsetMinutes are non-nullable, so a missing field deserializes as 0.
''' </summary>
Public NotInheritable Class SilaReligiousAdvanceReminderRule
    <JsonProperty("id")>
    Public Property Id As String

    <JsonProperty("captionAr")>
    Public Property CaptionAr As String

    <JsonProperty("kind")>
    Public Property Kind As String

    <JsonProperty("month")>
    Public Property Month As Integer?

    <JsonProperty("day")>
    Public Property Day As Integer?

    <JsonProperty("dayOfWeek")>
    Public Property DayOfWeek As Integer?

    <JsonProperty("daysBefore")>
    Public Property DaysBefore As Integer

    <JsonProperty("anchorPrayer")>
    Public Property AnchorPrayer As String

    <JsonProperty("offsetMinutes")>
    Public Property OffsetMinutes As Integer

    <JsonProperty("requiresConfirmation")>
    Public Property RequiresConfirmation As Boolean

    <JsonProperty("priority")>
    Public Property Priority As Integer
End Class

Public NotInheritable Class SilaReligiousPackage
    Private ReadOnly _days As Dictionary(Of String, SilaReligiousCalendarDay)
    Private ReadOnly _manifest As SilaReligiousPackageManifest
    Private ReadOnly _cities As List(Of SilaReligiousCity)
    Private ReadOnly _hijriDays As List(Of SilaReligiousHijriDay)
    Private ReadOnly _contentItems As List(Of SilaReligiousContentItem)
    Private ReadOnly _occasionRules As List(Of SilaReligiousOccasionRule)
    Private ReadOnly _reminderRules As List(Of SilaReligiousAdvanceReminderRule)

    Public Sub New(manifest As SilaReligiousPackageManifest,
                   cities As List(Of SilaReligiousCity),
                   days As Dictionary(Of String, SilaReligiousCalendarDay),
                   hijriDays As List(Of SilaReligiousHijriDay),
                   contentItems As List(Of SilaReligiousContentItem),
                   occasionRules As List(Of SilaReligiousOccasionRule),
                   Optional reminderRules As List(Of SilaReligiousAdvanceReminderRule) = Nothing)
        _manifest = manifest
        _cities = If(cities, New List(Of SilaReligiousCity)())
        ' Only the fallback dictionary gets the case-insensitive comparer, while a passed-in
        ' dictionary keeps its own. Keys from BuildDayKey are already lower-cased, so FindDay
        ' matches either way as long as entries were keyed with it.
        _days = If(days, New Dictionary(Of String, SilaReligiousCalendarDay)(StringComparer.OrdinalIgnoreCase))
        _hijriDays = If(hijriDays, New List(Of SilaReligiousHijriDay)())
        _contentItems = If(contentItems, New List(Of SilaReligiousContentItem)())
        _occasionRules = If(occasionRules, New List(Of SilaReligiousOccasionRule)())
        ' reminderRules is optional, and omitting it yields an empty list rather than Nothing.
        _reminderRules = If(reminderRules, New List(Of SilaReligiousAdvanceReminderRule)())
    End Sub

    Public ReadOnly Property Manifest As SilaReligiousPackageManifest
        Get
            Return _manifest
        End Get
    End Property

    ''' <summary>
    ''' These properties expose the live lists, so a caller adding or removing items changes the
    ''' package itself.
    ''' </summary>
    Public ReadOnly Property Cities As List(Of SilaReligiousCity)
        Get
            Return _cities
        End Get
    End Property

    Public ReadOnly Property HijriDays As List(Of SilaReligiousHijriDay)
        Get
            Return _hijriDays
        End Get
    End Property

    Public ReadOnly Property ContentItems As List(Of SilaReligiousContentItem)
        Get
            Return _contentItems
        End Get
    End Property

    Public ReadOnly Property OccasionRules As List(Of SilaReligiousOccasionRule)
        Get
            Return _occasionRules
        End Get
    End Property

    Public ReadOnly Property ReminderRules As List(Of SilaReligiousAdvanceReminderRule)
        Get
            Return _reminderRules
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when no day is stored under the key, because TryGetValue leaves calendarDay
    ''' unset. The time of day in value is ignored, since the key uses only its date part.
    ''' </summary>
    Public Function FindDay(cityCode As String, value As Date) As SilaReligiousCalendarDay
        Dim calendarDay As SilaReligiousCalendarDay = Nothing
        _days.TryGetValue(BuildDayKey(cityCode, value), calendarDay)
        Return calendarDay
    End Function

    ''' <summary>
    ''' Compares CityCode without trimming, so a code with surrounding spaces can succeed in FindDay
    ''' but match nothing here. No match gives an empty list, and results run in ascending
    ''' GregorianDate order.
    ''' </summary>
    Public Function GetDays(cityCode As String) As List(Of SilaReligiousCalendarDay)
        Return _days.Values _
            .Where(Function(calendarDay) String.Equals(calendarDay.CityCode, cityCode, StringComparison.OrdinalIgnoreCase)) _
            .OrderBy(Function(calendarDay) calendarDay.GregorianDate) _
            .ToList()
    End Function

    ''' <summary>
    ''' Example: " RYD " becomes "ryd|" followed by the date as yyyy-MM-dd. A null city code gives
    ''' an empty prefix, so the key starts with "|". Invariant culture keeps the digits and
    ''' separators the same under any current culture.
    ''' </summary>
    Friend Shared Function BuildDayKey(cityCode As String, value As Date) As String
        Return $"{(If(cityCode, String.Empty)).Trim().ToLowerInvariant()}|{value.Date.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)}"
    End Function
End Class
