Imports System.Globalization

''' <summary>إعدادات جدولة النسخ الاحتياطي التلقائي المحفوظة لشركة واحدة.</summary>
Public NotInheritable Class VelratoBackupSchedule
    ''' <summary>النسخ الاحتياطي التلقائي متوقف فلا تنشأ نسخة تلقائية.</summary>
    Public Property Stopped As Boolean

    ''' <summary>وقت النسخة اليومية المحلي.</summary>
    Public Property DailyTime As TimeSpan = New TimeSpan(2, 0, 0)
    ''' <summary>فترة النسخة المتكررة بالساعات، والصفر يعني لا نسخة متكررة.</summary>
    Public Property IntervalHours As Integer = 6
    ''' <summary>عدد أيام النسخ اليومية المحفوظة.</summary>
    Public Property KeepDays As Integer = 7
    ''' <summary>مسار النسخة الثانية، فارغ إن لم يُحدد.</summary>
    Public Property SecondPath As String = String.Empty

    ''' <summary>
    ''' Mirrors the DailyTime property default but is not linked to it, so change both together.
    ''' </summary>
    Public Const DefaultDailyTime As String = "02:00"

    Public Const DefaultIntervalHours As Integer = 6

    Public Const DefaultKeepDays As Integer = 7

    ''' <summary>
    ''' Age limit in hours for interval copies. FilesToDelete compares it inclusively, so a copy
    ''' exactly 48 hours old is kept.
    ''' </summary>
    Public Const IntervalKeepHours As Integer = 48

    ''' <summary>
    ''' Counts calendar months including the current one: 12 means this month plus the 11 before it.
    ''' </summary>
    Public Const MonthlyKeepMonths As Integer = 12

    ''' <summary>
    ''' Builds a schedule from raw stored values, which may be Nothing or DBNull. Any missing,
    ''' unparsable or out-of-range value leaves that property at its default.
    ''' </summary>
    Public Shared Function FromValues(stopAutoBackup As Object,
                                      dailyTime As Object,
                                      intervalHours As Object,
                                      keepDays As Object,
                                      secondPath As Object) As VelratoBackupSchedule
        Dim value As New VelratoBackupSchedule()

        ' --- النسخ الاحتياطي: 0 أو فارغ = مفعل، 1 = متوقف.
        value.Stopped = ToNumber(stopAutoBackup) = 1D

        ' --- الوقت اليومي: عند غيابه أو فساده تبقى القيمة الافتراضية.
        Dim dbTime As TimeSpan
        Dim timeText As String =
            (If(TypeOf dailyTime Is DBNull OrElse dailyTime Is Nothing,
                String.Empty,
                Convert.ToString(dailyTime, CultureInfo.InvariantCulture))).Trim()
        ' Accepts one- or two-digit hours with minutes, such as "2:30" or "02:30". Seconds or any
        ' other shape are rejected, and 02:00 stays.
        if (TimeSpan.TryParseExact(timeText,
                                 {"hh\:mm", "h\:mm"},
                                 CultureInfo.InvariantCulture,
                                 dbTime) AndAlso
            dbTime >= TimeSpan.Zero AndAlso
            dbTime < TimeSpan.FromDays(1)) Then
            value.DailyTime = dbTime
        End If

        ' --- الساعات: بين صفر وأربع وعشرين، وما خرج عنها يُهمل.
        Dim dbHours As Decimal = ToNumber(intervalHours)
        ' Zero is accepted and turns interval copies off. The -1 sentinel from ToNumber falls
        ' outside the range, so a missing value keeps 6.
        if (Not IsDBNull(intervalHours) AndAlso
            intervalHours IsNot Nothing AndAlso
            dbHours >= 0D AndAlso
            dbHours <= 24D) Then
            ' Convert.ToInt32 rounds half to even: 2.5 becomes 2 and 3.5 becomes 4.
            value.IntervalHours = Convert.ToInt32(dbHours)
        End If

        ' --- الأيام: بين 1 و365.
        Dim dbDays As Decimal = ToNumber(keepDays)
        ' A missing or unparsable value gives -1 and keeps the default of 7.
        if (dbDays >= 1D AndAlso dbDays <= 365D) Then
            value.KeepDays = Convert.ToInt32(dbDays)
        End If

        ' --- المسار الثاني بعد التشذيب.
        value.SecondPath =
            (If(TypeOf secondPath Is DBNull OrElse secondPath Is Nothing,
                String.Empty,
                Convert.ToString(secondPath, CultureInfo.InvariantCulture))).Trim()

        Return value
    End Function

    ''' <summary>
    ''' Returns -1 for Nothing, DBNull or unparsable text. Every caller's accepted range excludes
    ''' -1. NumberStyles.Any with the invariant culture reads "1,000" as 1000 and "(5)" as -5.
    ''' </summary>
    Private Shared Function ToNumber(value As Object) As Decimal
        If value Is Nothing OrElse TypeOf value Is DBNull Then
            Return -1D
        End If

        Dim number As Decimal
        if (Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture),
                           Globalization.NumberStyles.Any,
                           CultureInfo.InvariantCulture,
                           number)) Then
            Return number
        End If

        Return -1D
    End Function
End Class
