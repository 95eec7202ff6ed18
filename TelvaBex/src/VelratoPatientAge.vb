Imports System.Globalization
Imports System.Text

''' <summary>
''' مساعد لعمر المريض: إدخال بالسنوات والشهور، وعرض عربي (سنة/سنوات/شهر/شهور)،
''' والتعامل مع العمر كإجمالي شهور.
''' </summary>
Public NotInheritable Class VelratoPatientAge

    ''' <summary>
    ''' Only shared members are exposed, so the constructor is hidden to stop instances being
    ''' created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' أقصى سنوات مدعومة
    ''' </summary>
    Public Const MaxYears As Integer = 120

    ''' <summary>
    ''' يحلّل نص الإدخال للعمر ويحوّله إلى إجمالي شهور. يدعم صيغة «36.3» (سنوات.شهور)،
    ''' و«36 سنة 3 شهور»، و«36 و3». إن أُعيد False يجب إظهار تحذير في الواجهة.
    ''' </summary>
    Public Shared Function TryParseInput(ByVal text As String, ByRef totalMonths As Integer) As Boolean
        totalMonths = 0
        If text Is Nothing Then Return False

        ' Digits are normalized first because Integer.TryParse with the invariant culture rejects
        ' Arabic-Indic digits, although Char.IsDigit below accepts them.
        Dim s As String = NormalizeDigits(text.Trim())
        If s.Length = 0 Then Return False

        ' رفض الإشارات
        If s.IndexOf("-"c) >= 0 OrElse s.IndexOf("+"c) >= 0 Then Return False

        ' حالة «أ.ب»: نقطة تفصل السنة عن الشهر
        Dim dotPos As Integer = s.IndexOf("."c)
        If dotPos >= 0 Then
            Dim yPart As String = s.Substring(0, dotPos).Trim()
            Dim mPart As String = s.Substring(dotPos + 1).Trim()

            Dim y As Integer = 0
            ' An empty year part is allowed, so ".5" gives 5 months. NumberStyles.None rejects
            ' spaces, signs and separators inside the number.
            If yPart.Length > 0 AndAlso Not Integer.TryParse(yPart, NumberStyles.None, CultureInfo.InvariantCulture, y) Then
                Return False
            End If

            ' The part after the dot is whole months, not a decimal fraction: "36.3" is 36 years 3
            ' months, and "36.30" fails the 11-month limit.
            If mPart.Length < 1 OrElse mPart.Length > 2 Then Return False
            Dim m As Integer
            If Not Integer.TryParse(mPart, NumberStyles.None, CultureInfo.InvariantCulture, m) Then Return False

            If y < 0 OrElse y > MaxYears OrElse m > 11 Then Return False
            ' "36.3" gives 36*12+3 = 435.
            totalMonths = y * 12 + m
            Return True
        End If

        ' صيغة نصية بالعربية (سنة/شهر)
        Dim hasYearWord As Boolean = (s.Contains("سنة") OrElse s.Contains("سنوات") OrElse s.Contains("سنه"))
        Dim hasMonthWord As Boolean = (s.Contains("شهر") OrElse s.Contains("شهور") OrElse s.Contains("أشهر"))

        If hasYearWord OrElse hasMonthWord Then
            Dim nums As New List(Of Integer)
            Dim buf As String = ""
            ' Any non-digit ends a run, so "36 سنة 3 شهور" yields [36, 3]. A run too long for
            ' Integer fails TryParse, and the whole input is rejected.
            For Each ch As Char In s
                If Char.IsDigit(ch) Then
                    buf &= ch
                ElseIf buf.Length > 0 Then
                    Dim v As Integer
                    If Not Integer.TryParse(buf, NumberStyles.None, CultureInfo.InvariantCulture, v) Then Return False
                    nums.Add(v)
                    buf = ""
                End If
            Next
            If buf.Length > 0 Then
                Dim v2 As Integer
                If Not Integer.TryParse(buf, NumberStyles.None, CultureInfo.InvariantCulture, v2) Then Return False
                nums.Add(v2)
            End If
            If nums.Count = 0 OrElse nums.Count > 2 Then Return False

            Dim years As Integer = 0
            Dim months As Integer = 0
            ' Numbers are taken in text order, whatever position the words have.
            If hasYearWord AndAlso hasMonthWord Then
                If nums.Count <> 2 Then Return False
                years = nums(0)
                months = nums(1)
            ElseIf hasYearWord Then
                If nums.Count <> 1 Then Return False
                years = nums(0)
            Else
                ' A month word alone accepts at most 11, so "18 شهر" is rejected.
                If nums.Count <> 1 Then Return False
                months = nums(0)
            End If

            If years < 0 OrElse years > MaxYears OrElse months > 11 Then Return False
            totalMonths = years * 12 + months
            Return True
        End If

        ' أرقام فقط: رقم واحد = سنوات، رقمان = سنوات ثم شهور
        Dim nums2 As New List(Of Integer)
        Dim buf2 As String = ""
        For Each ch As Char In s
            If Char.IsDigit(ch) Then
                buf2 &= ch
            ElseIf buf2.Length > 0 Then
                Dim v As Integer
                If Not Integer.TryParse(buf2, NumberStyles.None, CultureInfo.InvariantCulture, v) Then Return False
                nums2.Add(v)
                buf2 = ""
            End If
        Next
        If buf2.Length > 0 Then
            Dim v As Integer
            If Not Integer.TryParse(buf2, NumberStyles.None, CultureInfo.InvariantCulture, v) Then Return False
            nums2.Add(v)
        End If

        If nums2.Count = 0 OrElse nums2.Count > 2 Then Return False

        Dim y2 As Integer = nums2(0)
        Dim m2 As Integer = If(nums2.Count = 2, nums2(1), 0)

        If y2 < 0 OrElse y2 > MaxYears OrElse m2 > 11 Then Return False
        totalMonths = y2 * 12 + m2
        Return True
    End Function

    ''' <summary>
    ''' عدد الشهور الكاملة بين تاريخ الميلاد والتاريخ المعطى
    ''' </summary>
    Public Shared Function MonthsBetween(ByVal birth As Date, ByVal at As Date) As Integer
        Dim atDate As Date = at.Date
        Dim birthDate As Date = birth.Date

        ' ميلاد في المستقبل: لا يمكن حساب عمر موجب، نُرجع صفراً
        If birthDate > atDate Then Return 0

        Dim total As Integer = (atDate.Year - birthDate.Year) * 12 _
                             + (atDate.Month - birthDate.Month)

        ' Only full months count. If birth is the 20th and the target is the 10th three months
        ' later, the result is 3-1 = 2. A birth on the 31st does not complete a month that ends on
        ' the 30th.
        If atDate.Day < birthDate.Day Then total -= 1

        ' تأمين أخير ضد القيم السالبة في أي حالة
        If total < 0 Then total = 0
        Return total
    End Function

    ''' <summary>
    ''' العرض العربي: «1 سنة» أو «{0} سنوات»، و«1 شهر» أو «{0} شهور»
    ''' </summary>
    Public Shared Function ArabicDisplay(ByVal years As Integer, ByVal months As Integer) As String
        ' Out-of-range values are clamped, never thrown. Extra months are not carried into years,
        ' so (0, 14) shows as 11 months.
        If years < 0 Then years = 0
        If months < 0 Then months = 0
        If years > MaxYears Then years = MaxYears
        If months > 11 Then months = 11

        Dim yearText As String = ""
        If years = 1 Then
            yearText = "1 سنة"
        ElseIf years >= 2 Then
            yearText = years.ToString(CultureInfo.InvariantCulture) & " سنوات"
        End If

        Dim monthText As String = ""
        If months = 1 Then
            monthText = "1 شهر"
        ElseIf months >= 2 Then
            monthText = months.ToString(CultureInfo.InvariantCulture) & " شهور"
        End If

        If yearText.Length = 0 AndAlso monthText.Length = 0 Then Return "0 سنوات"
        If monthText.Length = 0 Then Return yearText
        If yearText.Length = 0 Then Return monthText
        Return yearText & " " & monthText
    End Function

    Public Shared Function ArabicDisplayFromMonths(ByVal totalMonths As Integer) As String
        If totalMonths < 0 Then totalMonths = 0
        ' 435 months displays as 36 years 3 months.
        Return ArabicDisplay(totalMonths \ 12, totalMonths Mod 12)
    End Function

    Public Shared Function ArabicDisplayFromBirthDate(ByVal birth As Date, ByVal at As Date) As String
        Return ArabicDisplayFromMonths(MonthsBetween(birth, at))
    End Function

    ''' <summary>
    ''' نص العمر بصيغة «{0}Y {1}M». مثال: 36.5 ← «36Y 5M». عند صفر شهور: «36Y».
    ''' </summary>
    Public Shared Function PrintTextFromMonths(ByVal totalMonths As Integer) As String
        If totalMonths < 0 Then totalMonths = 0
        Dim years As Integer = totalMonths \ 12
        Dim months As Integer = totalMonths Mod 12
        ' Only years are clamped. 1460 months prints "120Y 8M".
        If years > MaxYears Then years = MaxYears

        Dim y As String = years.ToString(CultureInfo.InvariantCulture) & "Y"
        If months = 0 Then Return y

        Return y & " " & months.ToString(CultureInfo.InvariantCulture) & "M"
    End Function

    ''' <summary>
    ''' قيمة العمر للطباعة.
    ''' </summary>
    Public Shared Function PrintParameter(ByVal birth As Object, ByVal ageMonths As Object, ByVal at As Date) As Object
        ' مريض بلا عمر مسجّل: نحسب العمر من تاريخ الميلاد.
        If ageMonths Is Nothing OrElse TypeOf ageMonths Is DBNull OrElse Not IsNumericCompat(ageMonths) Then

            ' With a birth date this branch returns the Y/M text from full months. Without one
            ' (Nothing, DBNull or empty text, as a NULL column reads) it returns the Integer 0. CDate
            ' throws if birth is not convertible to a date.
            If birth Is Nothing OrElse TypeOf birth Is DBNull OrElse Convert.ToString(birth) = "" Then Return 0
            Return PrintTextFromMonths(MonthsBetween(CDate(birth), at))
        End If

        ' A recorded birth date always wins over the stored month count.
        If birth Is Nothing OrElse TypeOf birth Is DBNull OrElse Convert.ToString(birth) = "" Then
            Return PrintTextFromMonths(Convert.ToInt32(ageMonths, CultureInfo.InvariantCulture))
        End If
        Return PrintTextFromMonths(MonthsBetween(CDate(birth), at))
    End Function

    ''' <summary>
    ''' تقدير تاريخ الميلاد من إجمالي الشهور: أول يوم من شهر الميلاد التقريبي.
    ''' </summary>
    Public Shared Function ApproximateBirthDate(ByVal totalMonths As Integer, ByVal at As Date) As Date
        If totalMonths < 0 Then totalMonths = 0
        Dim b As Date = at.AddMonths(-totalMonths)
        ' AddMonths clamps the day to the target month's length. The day is then reset to 1.
        Return New Date(b.Year, b.Month, 1)
    End Function

    Private Shared Function IsNumericCompat(ByVal value As Object) As Boolean
        Dim d As Decimal
        ' Only integer text passes, so a stored 12.5 counts as no age.
        Return Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, d)
    End Function

    ''' <summary>
    ''' يحوّل الأرقام العربية الشرقية إلى لاتينية
    ''' </summary>
    Private Shared Function NormalizeDigits(ByVal text As String) As String
        ' Text without Arabic-Indic digits is returned unchanged.
        If text.IndexOfAny(New Char() {ChrW(&H660), ChrW(&H661), ChrW(&H662), ChrW(&H663), ChrW(&H664),
                                       ChrW(&H665), ChrW(&H666), ChrW(&H667), ChrW(&H668), ChrW(&H669)}) < 0 Then Return text

        Dim result As New StringBuilder(text.Length)
        For Each ch As Char In text
            Dim code As Integer = Convert.ToInt32(ch)
            If code >= &H660 AndAlso code <= &H669 Then
                ' Only U+0660–U+0669 are mapped. Other Unicode digits stay unmapped and later make
                ' parsing fail.
                result.Append(ChrW(Asc("0"c) + (code - &H660)))
            Else
                result.Append(ch)
            End If
        Next
        Return result.ToString()
    End Function

End Class
