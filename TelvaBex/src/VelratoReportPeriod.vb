''' <summary>Validated relative-period contract. The keys name report parameters only and no authority decision may depend on this type.</summary>
Public NotInheritable Class VelratoReportPeriod
    ''' <summary>
    ''' Contains compares ordinally and case-sensitively, so "This_Month" is unknown.
    ''' </summary>
    Public Shared ReadOnly Presets As String() = {"this_month", "last_month", "year_to_date"}

    ''' <summary>The fixed relative-period vocabulary; callers must not substitute their own names or formulas.</summary>
    Public Property Preset As String

    ''' <summary>First report parameter key for the period, never a resolved date.</summary>
    Public Property FromKey As String

    ''' <summary>Second report parameter key for the period, never a resolved date.</summary>
    Public Property ToKey As String

    ''' <summary>
    ''' A missing token is not an error and yields Nothing. Otherwise an object is returned even
    ''' when errors were added, so callers must check errors; all problems are collected rather
    ''' than stopping at the first.
    ''' </summary>
    Public Shared Function Parse(token As Newtonsoft.Json.Linq.JToken, errors As List(Of String)) As VelratoReportPeriod
        If token Is Nothing Then Return Nothing
        Dim obj = TryCast(token, Newtonsoft.Json.Linq.JObject)
        If obj Is Nothing Then
            errors.Add("period يجب أن يكون كائنًا.")
            Return Nothing
        End If
        ' The count catches extra or missing properties, but parsing continues so key errors
        ' are reported too.
        If obj.Count <> 3 Then errors.Add("period يحتاج بالضبط preset و from_key و to_key.")
        Dim p = New VelratoReportPeriod With {
            .Preset = VelratoReportText.TrimTo(obj.Value(Of String)("preset"), 32),
            .FromKey = VelratoReportText.TrimTo(obj.Value(Of String)("from_key"), 64),
            .ToKey = VelratoReportText.TrimTo(obj.Value(Of String)("to_key"), 64)}
        If Not Presets.Contains(p.Preset) Then errors.Add("فترة نسبية غير معروفة: " & p.Preset)
        If String.IsNullOrWhiteSpace(p.FromKey) OrElse String.IsNullOrWhiteSpace(p.ToKey) Then
            errors.Add("الفترة النسبية تحتاج from_key و to_key.")
        ElseIf String.Equals(p.FromKey, p.ToKey, StringComparison.Ordinal) Then
            errors.Add("from_key و to_key يجب أن يكونا بارامترين مختلفين.")
        End If
        Return p
    End Function

    ''' <summary>
    ''' Returns (from, to). The end is businessToday as passed, time of day included, while
    ''' starts are at midnight. Example: for this_month, today the 15th gives the 1st through
    ''' the 15th.
    ''' </summary>
    Public Function Resolve(businessToday As Date,
                            Optional fiscalYearStart As Date? = Nothing) As KeyValuePair(Of Date, Date)
        Select Case Preset
            Case "this_month"
                Return New KeyValuePair(Of Date, Date)(
                    New Date(businessToday.Year, businessToday.Month, 1), businessToday)
            Case "last_month"
                Dim monthStart As New Date(businessToday.Year, businessToday.Month, 1)
                Dim previousStart As Date = monthStart.AddMonths(-1)
                ' Example: any day in March gives 1 February through the last day of February,
                ' 28 or 29.
                Return New KeyValuePair(Of Date, Date)(previousStart, monthStart.AddDays(-1))
            Case "year_to_date"
                If fiscalYearStart.HasValue Then
                    Return New KeyValuePair(Of Date, Date)(
                        MostRecentOccurrence(fiscalYearStart.Value, businessToday), businessToday)
                End If
                ' Without a fiscal start, year to date begins on 1 January of today's year.
                Return New KeyValuePair(Of Date, Date)(
                    New Date(businessToday.Year, 1, 1), businessToday)
            Case Else
                ' Unknown presets, which Parse already reports, resolve to a MinValue pair.
                Return New KeyValuePair(Of Date, Date)(Date.MinValue, Date.MinValue)
        End Select
    End Function

    ' أحدث مرور لتاريخ بدء السنة المالية لا يتجاوز اليوم الجاري؛ 29 فبراير يُعامل كـ 28 في السنوات غير الكبيسة.
    Private Shared Function MostRecentOccurrence(fiscalYearStart As Date, businessToday As Date) As Date
        Dim year = businessToday.Year
        Dim month = fiscalYearStart.Month
        Dim day = fiscalYearStart.Day
        If month = 2 AndAlso day = 29 AndAlso Not Date.IsLeapYear(year) Then day = 28
        Dim candidate As New Date(year, month, day)
        If candidate <= businessToday Then Return candidate
        ' Example: a start of 1 July with today 10 March gives 1 July of the previous year.
        year -= 1
        day = fiscalYearStart.Day
        If month = 2 AndAlso day = 29 AndAlso Not Date.IsLeapYear(year) Then day = 28
        Return New Date(year, month, day)
    End Function

End Class
