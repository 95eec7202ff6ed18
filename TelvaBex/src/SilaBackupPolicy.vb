Imports System.Globalization
Imports System.IO

''' <summary>
''' جدول النسخ الاحتياطي المجدول كما يُقرأ من خمس قيم في الإعدادات:
''' الإيقاف، والوقت اليومي، وساعات النسخ التلقائي، وأيام الاحتفاظ، والمسار الثاني.
''' </summary>
Public NotInheritable Class SilaBackupSchedule
    Public Const DefaultDailyTime As String = "02:00"
    Public Const DefaultIntervalHours As Integer = 6
    Public Const DefaultKeepDays As Integer = 7
    ''' <summary>مدة الاحتفاظ بالنسخ التلقائية بالساعات.</summary>
    Public Const IntervalKeepHours As Integer = 48
    ''' <summary>عدد الأشهر التي يُحتفظ فيها بنسخة يومية واحدة لكل شهر.</summary>
    Public Const MonthlyKeepMonths As Integer = 12

    Public Property Stopped As Boolean
    Public Property DailyTime As TimeSpan = New TimeSpan(2, 0, 0)
    Public Property IntervalHours As Integer = DefaultIntervalHours
    Public Property KeepDays As Integer = DefaultKeepDays
    Public Property SecondPath As String = String.Empty

    ''' <summary>يبني الجدول من القيم الخمسة، وتبقى القيمة الافتراضية لكل قيمة غائبة أو تالفة.</summary>
    Public Shared Function FromValues(stopAutoBackup As Object, dailyTime As Object,
                                      intervalHours As Object, keepDays As Object,
                                      secondPath As Object) As SilaBackupSchedule
        Dim data As New SilaBackupSchedule
        ' Only a value that parses to exactly 1 stops backups. Null or text that is not a
        ' number gives -1.
        data.Stopped = ToNumber(stopAutoBackup) = 1

        Dim parsedTime As TimeSpan
        If TimeSpan.TryParseExact(
            If(TypeOf dailyTime Is DBNull OrElse dailyTime Is Nothing, String.Empty, Convert.ToString(dailyTime, CultureInfo.InvariantCulture)).Trim(),
            New String() {"hh\:mm", "h\:mm"},
            CultureInfo.InvariantCulture, parsedTime) AndAlso parsedTime >= TimeSpan.Zero AndAlso parsedTime < TimeSpan.FromDays(1) Then
            data.DailyTime = parsedTime
        End If

        Dim hours = ToNumber(intervalHours)
        ' Zero is accepted and turns interval backups off, because NextDue requires more than
        ' zero. CInt rounds halves to even, so 7.5 becomes 8.
        If Not (TypeOf intervalHours Is DBNull) AndAlso intervalHours IsNot Nothing AndAlso hours >= 0 AndAlso hours <= 24 Then
            data.IntervalHours = CInt(hours)
        End If

        Dim days = ToNumber(keepDays)
        ' Values outside 1 to 365, null or unparseable values keep the default of 7.
        If days >= 1 AndAlso days <= 365 Then data.KeepDays = CInt(days)

        data.SecondPath =
            If(TypeOf secondPath Is DBNull OrElse secondPath Is Nothing, String.Empty, Convert.ToString(secondPath, CultureInfo.InvariantCulture)).Trim()
        Return data
    End Function

    Private Shared Function ToNumber(value As Object) As Decimal
        ' -1 fails every range check, so the default stays.
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return -1
        Dim number As Decimal
        If Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture),
                            NumberStyles.Any, CultureInfo.InvariantCulture, number) Then Return number
        Return -1
    End Function

End Class

''' <summary>ملف نسخة احتياطية مُحلل إلى مكوناته.</summary>
Public NotInheritable Class SilaBackupFile
    Public Property FullPath As String
    Public Property Database As String
    Public Property Kind As SilaBackupKind
    Public Property StampLocal As DateTime
End Class

''' <summary>
''' سياسة النسخ المجدول -- دالة واحدة تجيب عن سؤال الاستحقاق، ودالة
''' واحدة تختار ما يُحذف. لا إدخال/إخراج، الإدخال هو الجدول وقائمة الملفات والوقت.
'''
''' اسم الملف: SafeName + العلامة (يومي = _SilaDaily_ | تلقائي = _SilaAuto_) + الطابع + الامتداد.
''' </summary>
Public NotInheritable Class SilaBackupPolicy

    Private Const DailyMark As String = "_SilaDaily_"
    Private Const AutoMark As String = "_SilaAuto_"
    ''' <summary>
    ''' Stamps have minute precision. Two backups of the same kind in the same minute get the
    ''' same name.
    ''' </summary>
    Private Const StampFormat As String = "yyyy-MM-dd_HH.mm"

    Private Sub New()
    End Sub

    ''' <summary>اسم آمن لاسم الملف.</summary>
    Public Shared Function SafeName(database As String) As String
        Return New String((If(database, String.Empty)).
            Select(Function(c) If(Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "-"c, c, "_"c)).ToArray())
    End Function

    ''' <summary>اسم ملف النسخة الاحتياطية.</summary>
    Public Shared Function FileName(database As String, kind As SilaBackupKind, stampLocal As DateTime, extension As String) As String
        Return SafeName(database) & If(kind = SilaBackupKind.Daily, DailyMark, AutoMark) &
               stampLocal.ToString(StampFormat, CultureInfo.InvariantCulture) & extension
    End Function

    ''' <summary>يحلل اسم ملف لقاعدة، ويعيد Nothing إن لم يطابق العرف.</summary>
    Public Shared Function TryParse(fullPath As String, database As String) As SilaBackupFile
        Dim name = Path.GetFileNameWithoutExtension(fullPath)
        Dim safe = SafeName(database)
        ' العلامتان مختلفتان ولا تتطابق بادئتان -- الترتيب لا يهم.
        For Each pair In New KeyValuePair(Of String, SilaBackupKind)() {
            New KeyValuePair(Of String, SilaBackupKind)(DailyMark, SilaBackupKind.Daily),
            New KeyValuePair(Of String, SilaBackupKind)(AutoMark, SilaBackupKind.Interval)}
            Dim prefix = safe & pair.Key
            ' The match ignores case. Since SafeName maps many characters to "_", different
            ' database names can share a prefix.
            If name.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then
                Dim stamp As DateTime
                ' The rest of the name must be exactly the stamp. Any extra suffix makes the
                ' file unrecognised, so it is never deleted.
                If DateTime.TryParseExact(name.Substring(prefix.Length), StampFormat,
                                          CultureInfo.InvariantCulture, DateTimeStyles.None, stamp) Then
                    Return New SilaBackupFile With {.FullPath = fullPath, .Database = database, .Kind = pair.Value, .StampLocal = stamp}
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>النوع المستحق للنسخ الآن، أو Nothing.</summary>
    Public Shared Function NextDue(schedule As SilaBackupSchedule, files As IEnumerable(Of SilaBackupFile),
                                   nowLocal As DateTime) As SilaBackupKind?
        If schedule Is Nothing OrElse schedule.Stopped Then Return Nothing
        Dim all = If(files, Enumerable.Empty(Of SilaBackupFile)()).ToList()
        ' Daily wins over interval when both are due. A daily file made earlier today but
        ' before DailyTime does not count, so the daily run still happens once that time
        ' passes.
        If nowLocal.TimeOfDay >= schedule.DailyTime AndAlso
           Not all.Any(Function(f) f.Kind = SilaBackupKind.Daily AndAlso f.StampLocal.Date = nowLocal.Date AndAlso
                                   f.StampLocal.TimeOfDay >= schedule.DailyTime) Then Return SilaBackupKind.Daily
        If schedule.IntervalHours > 0 Then
            ' The newest file of either kind restarts the interval clock. With no files,
            ' MinValue makes an interval backup due at once. Example: 6 hours with the newest
            ' at 08:00 means due from 14:00.
            Dim last = If(all.Count = 0, DateTime.MinValue, all.Max(Function(f) f.StampLocal))
            If nowLocal - last >= TimeSpan.FromHours(schedule.IntervalHours) Then Return SilaBackupKind.Interval
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' ما يُحذف: اليومي يُحتفظ به خلال آخر KeepDays يوماً، ومعه آخر نسخة يومية
    ''' لكل شهر خلال 12 شهراً؛ والتلقائي يُحتفظ به 48 ساعة.
    ''' الأحدث لا يُحذف أبداً.
    ''' </summary>
    Public Shared Function FilesToDelete(schedule As SilaBackupSchedule, files As IEnumerable(Of SilaBackupFile),
                                         nowLocal As DateTime) As List(Of SilaBackupFile)
        Dim all = (If(files, Enumerable.Empty(Of SilaBackupFile)())).OrderBy(Function(f) f.StampLocal).ToList()
        Dim deleted As New List(Of SilaBackupFile)()
        ' Empty or null input deletes nothing.
        If all.Count = 0 Then Return deleted
        Dim latest = all.Last()
        ' 7 أيام عند غياب الجدول، ويوم واحد على الأقل.
        Dim keepDays = If(schedule Is Nothing, 7, Math.Max(1, schedule.KeepDays))
        ' With keepDays 7, today and the six previous days are kept, starting from midnight,
        ' whatever the time now.
        Dim dailyFrom = nowLocal.Date.AddDays(-(keepDays - 1))
        ' This is twelve calendar months counting the current one. It starts on the 1st of the
        ' month eleven months back.
        Dim monthlyFrom = New DateTime(nowLocal.Year, nowLocal.Month, 1).AddMonths(-(SilaBackupSchedule.MonthlyKeepMonths - 1))
        ' Only the last daily file in each month is kept. The key is year*100+month, so month
        ' 3 of a year gives year*100+3.
        Dim monthlyOne = New HashSet(Of SilaBackupFile)(all.Where(Function(f) f.Kind = SilaBackupKind.Daily AndAlso f.StampLocal >= monthlyFrom).
            GroupBy(Function(f) f.StampLocal.Year * 100 + f.StampLocal.Month).Select(Function(g) g.OrderBy(Function(f) f.StampLocal).Last()))
        For Each f In all
            ' The newest file is never deleted, even an interval file older than 48 hours. It
            ' is matched by reference, so another file with the same stamp is not protected.
            If Object.ReferenceEquals(f, latest) Then Continue For
            Dim keep As Boolean
            If f.Kind = SilaBackupKind.Daily Then
                keep = f.StampLocal >= dailyFrom OrElse monthlyOne.Contains(f)
            Else
                ' The 48-hour window is inclusive, and it is counted from now, not from the
                ' newest file.
                keep = nowLocal - f.StampLocal <= TimeSpan.FromHours(SilaBackupSchedule.IntervalKeepHours)
            End If
            If Not keep Then deleted.Add(f)
        Next
        Return deleted
    End Function

End Class

''' <summary>نتيجة عملية نسخ احتياطي مجدول واحدة.</summary>
Public NotInheritable Class SilaScheduledBackupResult
    Public Property Succeeded As Boolean
    Public Property FilePath As String = String.Empty
    Public Property State As String = String.Empty
    Public Property SecondCopyState As String = String.Empty
    Public Property Deleted As Integer
End Class
