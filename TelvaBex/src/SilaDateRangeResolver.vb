' Turns free Arabic text about a reporting period into a VelratoPlanDateRange whose Kind is set
' and whose From and To are yyyy-MM-dd strings. Resolve tries these sources in order: an explicit
' "from…to" or "between…and" pair of dates, then a single month given by number, number word or
' name, then an already filled custom range, and last a relative period inferred from keywords.
' The two month dictionaries are shared read-only tables used by both the month extractor and
' StripDateExpressions, which removes the same kinds of expressions from text. Relative periods
' are computed from Date.Today, so they follow the local clock.
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Has only shared members, and the private constructor below keeps it from being instantiated.
''' </summary>
Public NotInheritable Class SilaDateRangeResolver
  Private Sub New()
  End Sub

  ''' <summary>
  ''' Maps Arabic month names, including the Levantine names and hamza and spelling variants, to
  ''' month numbers 1–12, so several keys share one number. The month extractor runs each key
  ''' through NormalizeArabic before it matches, which is the same treatment the question text gets.
  ''' </summary>
  Private Shared ReadOnly ArabicMonthNames As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
    {"يناير", 1}, {"كانون الثاني", 1},
    {"فبراير", 2}, {"فبرائر", 2}, {"شباط", 2},
    {"مارس", 3}, {"اذار", 3}, {"آذار", 3},
    {"ابريل", 4}, {"أبريل", 4}, {"إبريل", 4}, {"نيسان", 4},
    {"مايو", 5}, {"ايار", 5}, {"أيار", 5},
    {"يونيو", 6}, {"حزيران", 6},
    {"يوليو", 7}, {"تموز", 7},
    {"اغسطس", 8}, {"أغسطس", 8}, {"آب", 8}, {"اب", 8},
    {"سبتمبر", 9}, {"ايلول", 9}, {"أيلول", 9},
    {"اكتوبر", 10}, {"أكتوبر", 10}, {"تشرين الاول", 10}, {"تشرين الأول", 10},
    {"نوفمبر", 11}, {"تشرين الثاني", 11},
    {"ديسمبر", 12}, {"كانون الاول", 12}, {"كانون الأول", 12}
  }

  ''' <summary>
  ''' Maps cardinal and ordinal Arabic number words for 1–12, with spelling variants, to month
  ''' numbers. These words count only after a month keyword. The entries for 11 and 12 are two
  ''' words, and the extractor's pattern allows an optional trailing "عشر" for them.
  ''' </summary>
  Private Shared ReadOnly ArabicMonthNumberWords As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
    {"واحد", 1}, {"الأول", 1}, {"الاول", 1}, {"اول", 1}, {"أول", 1},
    {"اثنين", 2}, {"إثنين", 2}, {"الثاني", 2}, {"التاني", 2}, {"ثاني", 2},
    {"ثلاثة", 3}, {"ثلاثه", 3}, {"الثالث", 3}, {"ثالث", 3},
    {"أربعة", 4}, {"اربعة", 4}, {"أربعه", 4}, {"اربعه", 4}, {"الرابع", 4}, {"رابع", 4},
    {"خمسة", 5}, {"خمسه", 5}, {"الخامس", 5}, {"خامس", 5},
    {"ستة", 6}, {"سته", 6}, {"السادس", 6}, {"سادس", 6},
    {"سبعة", 7}, {"سبعه", 7}, {"السابع", 7}, {"سابع", 7},
    {"ثمانية", 8}, {"ثمانيه", 8}, {"الثامن", 8}, {"ثامن", 8},
    {"تسعة", 9}, {"تسعه", 9}, {"التاسع", 9}, {"تاسع", 9},
    {"عشرة", 10}, {"عشره", 10}, {"العاشر", 10}, {"عاشر", 10},
    {"احدى عشر", 11}, {"إحدى عشر", 11}, {"احدي عشر", 11}, {"الحادي عشر", 11}, {"الحادى عشر", 11},
    {"اثنى عشر", 12}, {"اثني عشر", 12}, {"الثاني عشر", 12}, {"الثانى عشر", 12}
  }

  ''' <summary>
  ''' Returns existingRange itself, mutated, when it is not Nothing, and otherwise a new range. A
  ''' range found in the text overrides whatever the existing range already holds.
  ''' </summary>
  Public Shared Function Resolve(userText As String, existingRange As VelratoPlanDateRange,
                                 Optional logContext As SilaAiLogContext = Nothing) As VelratoPlanDateRange
    ' If returns the same reference, so the caller's object is updated in place.
    Dim result = If(existingRange, New VelratoPlanDateRange())
    ' Kind is trimmed and lowercased before comparison, so " This_Week" counts as this_week, and
    ' Nothing becomes "".
    Dim kind = If(result.Kind, "").Trim().ToLowerInvariant()

    Dim customFromDate As Date = Nothing
    Dim customToDate As Date = Nothing
    ' An explicit date pair wins over everything else, including a month mention in the same text.
    If TryExtractCustomRange(userText, customFromDate, customToDate) Then
      ApplyResolvedRange(result, customFromDate, customToDate, "explicit_range", userText, logContext)
      Return result
    End If

    Dim arabicMonthFromDate As Date = Nothing
    Dim arabicMonthToDate As Date = Nothing
    If TryExtractArabicMonthRange(userText, arabicMonthFromDate, arabicMonthToDate, logContext) Then
      ApplyResolvedRange(result, arabicMonthFromDate, arabicMonthToDate, "arabic_month", userText, logContext)
      Return result
    End If

    ' An existing custom range is kept only when the text yields no range of its own and both
    ' bounds are non-empty. A custom kind with a blank bound falls through to the Select blocks,
    ' where it ends up as none.
    If kind = "custom" AndAlso result.From <> "" AndAlso result.To <> "" Then
      LogDateRangeNormalized(userText, result.From, result.To, "existing_custom", logContext)
      Return result
    End If

    Dim today = Date.Today
    ' An empty or "none" kind is inferred from the text, and the eight relative kinds pass through
    ' unchanged. Any other kind also passes through here, then resets to none in the next Select.
    Select Case kind
      Case "", "none"
        kind = InferKind(userText)
      Case "today", "yesterday", "this_week", "last_week", "this_month", "last_month", "this_year", "last_year"
      Case Else
    End Select

    Select Case kind
      Case "today"
        result.Kind = "today"
        result.From = today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        result.To = today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
      Case "yesterday"
        result.Kind = "yesterday"
        result.From = today.AddDays(-1).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        result.To = today.AddDays(-1).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
      Case "this_week"
        ' Weeks start on Saturday, and offset is the number of days back to the latest Saturday.
        ' On a Monday it is (1 - 6 + 7) Mod 7 = 2, so From is two days earlier. On a Saturday it
        ' is 0, and From equals today.
        Dim offset = CInt((CInt(today.DayOfWeek) - CInt(DayOfWeek.Saturday) + 7) Mod 7)
        result.Kind = "this_week"
        result.From = today.AddDays(-offset).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        result.To = today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
      Case "last_week"
        Dim offset = CInt((CInt(today.DayOfWeek) - CInt(DayOfWeek.Saturday) + 7) Mod 7)
        ' Last week is the full Saturday-to-Friday span just before the current week. From is
        ' seven days before the current week's Saturday, and To is the day before that Saturday.
        Dim currentWeekStart = today.AddDays(-offset)
        result.Kind = "last_week"
        result.From = currentWeekStart.AddDays(-7).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        result.To = currentWeekStart.AddDays(-1).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
      Case "this_month"
        result.Kind = "this_month"
        result.From = (New Date(today.Year, today.Month, 1)).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        result.To = today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
      Case "last_month"
        ' Stepping back one day from the first of this month lands on the last day of the previous
        ' month. This handles January and different month lengths with no special case: 15 March
        ' in a leap year gives 29 February, so the range is 1–29 February.
        Dim monthStart = New Date(today.Year, today.Month, 1)
        Dim prevMonthEnd = monthStart.AddDays(-1)
        result.Kind = "last_month"
        result.From = (New Date(prevMonthEnd.Year, prevMonthEnd.Month, 1)).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        result.To = prevMonthEnd.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
      Case "this_year"
        result.Kind = "this_year"
        result.From = (New Date(today.Year, 1, 1)).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        result.To = today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
      Case "last_year"
        result.Kind = "last_year"
        result.From = (New Date(today.Year - 1, 1, 1)).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        result.To = (New Date(today.Year - 1, 12, 31)).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
      ' An unknown or uninferable kind clears both bounds, so a none result carries empty From and
      ' To.
      Case Else
        result.Kind = "none"
        result.From = ""
        result.To = ""
    End Select

    If result.Kind <> "none" Then
      LogDateRangeNormalized(userText, result.From, result.To, result.Kind, logContext)
    End If
    Return result
  End Function

  ''' <summary>
  ''' Finds "من X الى Y" or "بين X و Y", where X and Y are numeric dates or the words for today and
  ''' yesterday. The earlier date goes to fromDate. Both outputs are reset first, so a False return
  ''' leaves them at Date's default.
  ''' </summary>
  Public Shared Function TryExtractCustomRange(question As String, ByRef fromDate As Date, ByRef toDate As Date) As Boolean
    fromDate = Nothing
    toDate = Nothing

    ' Eastern Arabic digits become Western digits first, so the [0-9] classes below match.
    Dim normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(question, "")).Trim()
    If normalized = "" Then Return False

    ' Folds the spellings of "to" into one form, and splits the contracted "to today" into two
    ' words so it fits the connector pattern. For example, "من 1/5/2024 لليوم" then matches.
    normalized = normalized.Replace("إلى", "الى").Replace("إلي", "الى").Replace("الى", "الي").Replace("لليوم", "الي اليوم")
    ' Latin and Arabic commas become spaces, so a trailing comma does not stick to a date token.
    normalized = Regex.Replace(normalized, "[,،]", " ")
    normalized = Regex.Replace(normalized, "\s+", " ").Trim()

    ' A token is any run of digits and separators, so its shape is checked only by
    ' TryParseFlexibleDateToken. If either token fails to parse, the "between" pattern is still
    ' tried.
    Dim fromToMatch = Regex.Match(normalized, "من\s+([0-9/\-\.]+|اليوم|امس|أمس)\s+(?:الي|الى|حتى|لحد|لغاية)\s+([0-9/\-\.]+|اليوم|امس|أمس)", RegexOptions.IgnoreCase)
    If fromToMatch.Success Then
      Dim parsedFromToStart As Date = Nothing
      Dim parsedFromToEnd As Date = Nothing
      If TryParseFlexibleDateToken(fromToMatch.Groups(1).Value, parsedFromToStart) AndAlso
         TryParseFlexibleDateToken(fromToMatch.Groups(2).Value, parsedFromToEnd) Then
        ' Reversed bounds are swapped, so "من 10/5/2024 الى 1/5/2024" gives 1 May to 10 May.
        fromDate = If(parsedFromToStart <= parsedFromToEnd, parsedFromToStart, parsedFromToEnd)
        toDate = If(parsedFromToStart <= parsedFromToEnd, parsedFromToEnd, parsedFromToStart)
        Return True
      End If
    End If

    Dim betweenMatch = Regex.Match(normalized, "بين\s+([0-9/\-\.]+|اليوم|امس|أمس)\s+و\s+([0-9/\-\.]+|اليوم|امس|أمس)", RegexOptions.IgnoreCase)
    If betweenMatch.Success Then
      Dim parsedBetweenStart As Date = Nothing
      Dim parsedBetweenEnd As Date = Nothing
      If TryParseFlexibleDateToken(betweenMatch.Groups(1).Value, parsedBetweenStart) AndAlso
         TryParseFlexibleDateToken(betweenMatch.Groups(2).Value, parsedBetweenEnd) Then
        fromDate = If(parsedBetweenStart <= parsedBetweenEnd, parsedBetweenStart, parsedBetweenEnd)
        toDate = If(parsedBetweenStart <= parsedBetweenEnd, parsedBetweenEnd, parsedBetweenStart)
        Return True
      End If
    End If

    ' Also reached when a pattern matches but one of its tokens does not parse.
    Return False
  End Function

  ''' <summary>
  ''' Removes the date expressions the extractors recognize: explicit ranges, a month keyword with
  ''' digits, month names, month number words after a keyword, and "until today" phrases. It returns
  ''' the text that is left. Each removal is replaced with a space so the surrounding words stay
  ''' apart.
  ''' </summary>
  Public Shared Function StripDateExpressions(text As String) As String
    Dim normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(text, "")).Trim()
    If normalized = "" Then Return ""

    ' A numeric date here needs at least one separator (day/month or a full date using /, - or .),
    ' or it can be the word for today or yesterday.
    Dim datePattern = "(?:[0-9]{1,4}[\/\-\.][0-9]{1,2}(?:[\/\-\.][0-9]{1,4})?|اليوم|امس|أمس)"

    normalized = Regex.Replace(normalized,
                               "\bمن\s+" & datePattern & "\s+(?:الى|إلى|الي|حتى|لحد|لغاية)\s+" & datePattern,
                               " ",
                               RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    normalized = Regex.Replace(normalized,
                               "\bبين\s+" & datePattern & "\s+و\s+" & datePattern,
                               " ",
                               RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    normalized = Regex.Replace(normalized,
                               "\b(?:شهر|لشهر|للشهر|الشهر)\s*[0-9]{1,2}(?:\s*(?:سنة|عام|لعام|لسنة)?\s*(?:19|20)[0-9]{2})?",
                               " ",
                               RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    ' The (?!\p{L}) lookahead stops a short name from matching the start of a longer word, for
    ' example "اب" inside "ابريل". The month keyword before a name is optional here.
    For Each monthName As String In ArabicMonthNames.Keys
      normalized = Regex.Replace(normalized,
                                 "(?:^|\s)(?:(?:شهر|لشهر|للشهر|الشهر)\s+)?" & Regex.Escape(monthName) & "(?!\p{L})(?:\s*(?:سنة|عام|لعام|لسنة)?\s*(?:19|20)[0-9]{2})?",
                                 " ",
                                 RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
    Next

    ' Number words are removed only when a month keyword comes before them, so a bare ordinal
    ' elsewhere in the text stays.
    For Each monthWord In ArabicMonthNumberWords.Keys
      normalized = Regex.Replace(normalized,
                                 "(?:^|\s)(?:شهر|لشهر|للشهر|الشهر)\s+" & Regex.Escape(monthWord) & "(?:\s*(?:سنة|عام|لعام|لسنة)?\s*(?:19|20)[0-9]{2})?",
                                 " ",
                                 RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
    Next

    ' Catches an "until today" phrase left over after a month expression was removed, as in "شهر 5
    ' حتى اليوم" once "شهر 5" is gone.
    normalized = Regex.Replace(normalized,
                               "\b(?:حتى|لغاية|الى|إلى|الي)\s+اليوم\b",
                               " ",
                               RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    normalized = Regex.Replace(normalized, "\s+", " ").Trim()
    ' Separators such as ":", "-" or commas that are left at the ends after removal are trimmed.
    Return normalized.Trim(" "c, ":"c, "-"c, "،"c, ","c)
  End Function

  ''' <summary>
  ''' The keyword checks run in a fixed order and the first hit wins. So text that contains both the
  ''' word for today and a week phrase resolves to today.
  ''' </summary>
  Private Shared Function InferKind(question As String) As String
    Dim q = If(question, "")

    If VelratoCanonicalTerms.ContainsAny(q, "اليوم", "هذا اليوم") Then Return "today"
    If VelratoCanonicalTerms.ContainsAny(q, "امس", "أمس") Then Return "yesterday"
    If VelratoCanonicalTerms.ContainsAny(q, "هذا الاسبوع", "هذا الأسبوع", "الاسبوع الحالي", "الأسبوع الحالي") Then Return "this_week"
    If VelratoCanonicalTerms.ContainsAny(q, "الاسبوع الماضي", "الأسبوع الماضي", "الاسبوع السابق", "الأسبوع السابق") Then Return "last_week"
    If VelratoCanonicalTerms.ContainsAny(q, "هذا الشهر", "الشهر الحالي") Then Return "this_month"
    If VelratoCanonicalTerms.ContainsAny(q, "الشهر الماضي", "الشهر السابق") Then Return "last_month"
    If VelratoCanonicalTerms.ContainsAny(q, "هذه السنه", "هذه السنة", "السنة الحالية", "هذا العام") Then Return "this_year"
    If VelratoCanonicalTerms.ContainsAny(q, "السنه الماضيه", "السنة الماضية", "السنه السابقه", "السنة السابقة", "العام الماضي", "العام السابق") Then Return "last_year"

    If Regex.IsMatch(VelratoCanonicalTerms.NormalizeDigitsToWestern(q), "\d{1,4}[\/\-\.]\d{1,2}[\/\-\.]\d{1,4}") Then
      Return "custom"
    End If

    Return "none"
  End Function

  ''' <summary>
  ''' Accepts the words for today and yesterday, a two-part day/month in the current year, a full
  ''' date in one of the fixed formats, and finally anything Date.TryParse accepts under the
  ''' invariant culture. Any time part is dropped.
  ''' </summary>
  Private Shared Function TryParseFlexibleDateToken(token As String, ByRef parsedDate As Date) As Boolean
    parsedDate = Nothing

    Dim value = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(token, "")).Trim()
    If value = "" Then Return False

    Dim normalized = VelratoCanonicalTerms.NormalizeArabic(value).ToLowerInvariant()
    If normalized = "اليوم" Then
      parsedDate = Date.Today
      Return True
    End If
    If normalized = "امس" Then
      parsedDate = Date.Today.AddDays(-1)
      Return True
    End If

    ' All separators become "/", so one set of formats covers "1-5-2024" and "1.5.2024".
    value = value.Replace(".", "/").Replace("-", "/")

    ' Two parts are read as day then month in the current year, so "5/3" is 5 March. If that day
    ' does not exist, as with "31/4", TryBuildDate fails and the format list below is tried.
    Dim monthOnlyMatch = Regex.Match(value, "^(\d{1,2})/(\d{1,2})$", RegexOptions.CultureInvariant)
    If monthOnlyMatch.Success Then
      Dim firstPart = 0
      Dim secondPart = 0
      If Integer.TryParse(monthOnlyMatch.Groups(1).Value, firstPart) AndAlso
         Integer.TryParse(monthOnlyMatch.Groups(2).Value, secondPart) Then
        If TryBuildDate(Date.Today.Year, secondPart, firstPart, parsedDate) Then
          Return True
        End If
      End If
    End If

    ' Day-first formats come before month-first ones, so an ambiguous "03/04/2024" is 3 April. A
    ' month-first format applies only when day-first cannot, so "12/25/2024" becomes 25 December.
    Dim knownFormats = {
      "d/M/yyyy", "dd/M/yyyy", "d/MM/yyyy", "dd/MM/yyyy",
      "d/M/yy", "dd/MM/yy",
      "yyyy/M/d", "yyyy/MM/dd",
      "M/d/yyyy", "MM/dd/yyyy"
    }

    If Date.TryParseExact(value, knownFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDate) Then
      parsedDate = parsedDate.Date
      Return True
    End If

    If Date.TryParse(value, CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDate) Then
      parsedDate = parsedDate.Date
      Return True
    End If

    Return False
  End Function

  ''' <summary>
  ''' Detects one month, written as a keyword with digits, a keyword with a number word, or a month
  ''' name, with an optional year. It returns that month's first and last day. When an "until today"
  ''' phrase appears and the month is the current month of this year, toDate is clipped to today.
  ''' </summary>
  Private Shared Function TryExtractArabicMonthRange(question As String,
                                                     ByRef fromDate As Date,
                                                     ByRef toDate As Date,
                                                     logContext As SilaAiLogContext) As Boolean
    fromDate = Nothing
    toDate = Nothing

    Dim normalizedQuestion = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(question, "")).Trim()
    If normalizedQuestion = "" Then Return False

    ' Every pattern below runs on this normalized, lowercased text, and month names are normalized
    ' the same way before they are matched.
    Dim questionText = VelratoCanonicalTerms.NormalizeArabic(normalizedQuestion).ToLowerInvariant()
    Dim monthNumber = 0
    ' A month written without a year gets this current-year default.
    Dim yearNumber = Date.Today.Year
    Dim monthToken = ""

    ' Digits are tried first: "شهر 5 2023" gives May 2023, and "شهر 5" alone keeps the current
    ' year. Only years starting with 19 or 20 are captured.
    Dim numericMonthMatch = Regex.Match(
      questionText,
      "(?:^|\s)(?:شهر|لشهر|للشهر|الشهر)\s*([0-9]{1,2})(?:\s*(?:سنه|عام|لعام|لسنه)?\s*((?:19|20)[0-9]{2}))?",
      RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
    If numericMonthMatch.Success Then
      ' The regex guarantees digits here, and a failed parse would leave 0, which the range checks
      ' below reject.
      Integer.TryParse(numericMonthMatch.Groups(1).Value, monthNumber)
      If numericMonthMatch.Groups(2).Success Then Integer.TryParse(numericMonthMatch.Groups(2).Value, yearNumber)
      monthToken = numericMonthMatch.Value.Trim()
    Else
      ' Captures one word plus an optional "عشر", so "شهر الثاني عشر" reaches the lookup and gives
      ' 12. A word not in the dictionary leaves monthNumber at 0, and month names are tried next.
      Dim numberWordMonthMatch = Regex.Match(
        questionText,
        "(?:^|\s)(?:شهر|لشهر|للشهر|الشهر)\s+([^\s]+(?:\s+عشر)?)(?:\s*(?:سنه|عام|لعام|لسنه)?\s*((?:19|20)[0-9]{2}))?",
        RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
      If numberWordMonthMatch.Success Then
        Dim monthWord = VelratoCanonicalTerms.NormalizeArabic(numberWordMonthMatch.Groups(1).Value.Trim()).ToLowerInvariant()
        If ArabicMonthNumberWords.ContainsKey(monthWord) Then
          monthNumber = ArabicMonthNumberWords(monthWord)
          If numberWordMonthMatch.Groups(2).Success Then Integer.TryParse(numberWordMonthMatch.Groups(2).Value, yearNumber)
          monthToken = numberWordMonthMatch.Value.Trim()
        End If
      End If
    End If

    ' Month names are tried in dictionary enumeration order, and the first name that matches ends
    ' the loop.
    If monthNumber = 0 Then
      For Each monthEntry In ArabicMonthNames
        Dim monthName = VelratoCanonicalTerms.NormalizeArabic(monthEntry.Key).ToLowerInvariant()
        If monthName = "" Then Continue For
        Dim monthPattern = "(?:^|\s)" & Regex.Escape(monthName) & "(?!\p{L})(?:\s*(?:سنه|عام|لعام|لسنه)?\s*((?:19|20)[0-9]{2}))?"
        Dim monthWordMatch = Regex.Match(questionText, monthPattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        If monthWordMatch.Success Then
          monthNumber = monthEntry.Value
          If monthWordMatch.Groups(1).Success Then Integer.TryParse(monthWordMatch.Groups(1).Value, yearNumber)
          monthToken = monthWordMatch.Value.Trim()
          Exit For
        End If
      Next
    End If

    ' A monthNumber of 0 means no month form matched.
    If monthNumber < 1 OrElse monthNumber > 12 Then Return False
    If yearNumber < 1900 OrElse yearNumber > 2100 Then Return False

    fromDate = New Date(yearNumber, monthNumber, 1)
    ' The last day is the first of the next month minus one day. February in a leap year gives the
    ' 29th, and December rolls over to January 1 and back to 31 December.
    toDate = fromDate.AddMonths(1).AddDays(-1)

    If IsUntilTodayExpression(questionText) AndAlso yearNumber = Date.Today.Year AndAlso monthNumber = Date.Today.Month Then
      toDate = Date.Today
    End If

    Return True
  End Function

  ''' <summary>
  ''' Every range taken from the text is stored as kind custom, whichever extractor found it. Both
  ''' bounds are written with the invariant culture in yyyy-MM-dd form.
  ''' </summary>
  Private Shared Sub ApplyResolvedRange(result As VelratoPlanDateRange,
                                        fromDate As Date,
                                        toDate As Date,
                                        source As String,
                                        userText As String,
                                        logContext As SilaAiLogContext)
    If result Is Nothing Then Return

    result.Kind = "custom"
    result.From = fromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    result.To = toDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    LogDateRangeNormalized(userText, result.From, result.To, source, logContext)
  End Sub

  Private Shared Sub LogDateRangeNormalized(userText As String, fromText As String, toText As String, source As String,
                                            logContext As SilaAiLogContext)
    If String.IsNullOrWhiteSpace(fromText) AndAlso String.IsNullOrWhiteSpace(toText) Then Return
  End Sub

  ''' <summary>
  ''' Tells the month extractor whether to clip the month's end to today.
  ''' </summary>
  Private Shared Function IsUntilTodayExpression(normalizedText As String) As Boolean
    Return Regex.IsMatch(If(normalizedText, ""),
                         "(?:حتى|لغاية|الى|الي)\s+اليوم",
                         RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
  End Function

  ''' <summary>
  ''' Checks the year (1900–2100), the month, and the day against the real month length before
  ''' constructing the date, so New Date is never given an invalid day. For example, 29/2 succeeds
  ''' only in a leap year.
  ''' </summary>
  Private Shared Function TryBuildDate(yearValue As Integer, monthValue As Integer, dayValue As Integer,
                                       ByRef parsedDate As Date) As Boolean
    parsedDate = Nothing
    If yearValue < 1900 OrElse yearValue > 2100 Then Return False
    If monthValue < 1 OrElse monthValue > 12 Then Return False
    If dayValue < 1 OrElse dayValue > Date.DaysInMonth(yearValue, monthValue) Then Return False

    parsedDate = New Date(yearValue, monthValue, dayValue)
    Return True
  End Function
End Class
