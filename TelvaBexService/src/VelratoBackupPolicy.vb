' Builds and parses the names of automatic backup files, and decides from a list of parsed backups
' and a caller-supplied local time which backup kind is due and which files fall outside
' retention. All members are shared and read no clock or disk, so every result depends only on the
' arguments. FileName and TryParse share the marks and stamp format, so names built by FileName
' parse back, with the stamp cut to the minute. TryParse output feeds NextDue and FilesToDelete,
' which take their limits from a VelratoBackupSchedule and its constants.
Imports System.Globalization
Imports System.IO

''' <summary>سياسة النسخ الاحتياطي التلقائي: الاسم والاستحقاق والاحتفاظ.
''' لا تقرأ ساعة ولا ملفا ولا قاعدة بيانات، فتُختبر دون بيئة.
'''
''' تسمية النسخ التلقائية على شكل:
''' قاعدة_VelratoDaily_yyyy-MM-dd_HH.mm.bak    (يومية)
''' قاعدة_VelratoAuto_yyyy-MM-dd_HH.mm.bak     (متكررة)
'''
''' سياسة الاحتفاظ:
'''   • المتكررة: تبقى 48 ساعة.
'''   • اليومية: تبقى KeepDays أيام.
'''   • آخر نسخة يومية من كل شهر تبقى اثني عشر شهرا.
'''   • أحدث نسخة لا تُحذف أبدا.
''' </summary>
Public NotInheritable Class VelratoBackupPolicy
    ''' <summary>
    ''' The mark sits between the cleaned database name and the stamp, and TryParse tells the kind
    ''' by matching the name prefix plus mark.
    ''' </summary>
    Private Const DailyMark As String = "_VelratoDaily_"
    Private Const AutoMark As String = "_VelratoAuto_"
    ''' <summary>
    ''' Minute precision, with a dot instead of a colon because colons are not allowed in Windows
    ''' file names; invariant culture keeps the digits and separators fixed.
    ''' </summary>
    Private Const StampFormat As String = "yyyy-MM-dd_HH.mm"

    ''' <summary>
    ''' The private constructor leaves the shared members as the only entry points.
    ''' </summary>
    Private Sub New()
    End Sub

    ' اسم قاعدة البيانات صالحا لاسم ملف.
    Public Shared Function SafeName(database As String) As String
        ' A Nothing name is treated as empty, which gives an empty prefix.
        Dim raw As String = If(database, String.Empty)
        ' Each character that is not a letter, digit, underscore or hyphen becomes an underscore,
        ' so the length is kept: "My Co." becomes "My_Co_". Unicode letters such as Arabic pass
        ' unchanged.
        Dim cleaned() As Char = (From c In raw
                                 Select If(Char.IsLetterOrDigit(c) OrElse
                                           c = "_"c OrElse c = "-"c,
                                           c, "_"c)).ToArray()
        Return New String(cleaned)
    End Function

    ' اسم ملف النسخة التلقائية.
    Public Shared Function FileName(database As String,
                                    kind As VelratoBackupKind,
                                    stampLocal As DateTime,
                                    extension As String) As String
        ' Any kind other than Daily gets the Auto mark.
        Dim mark As String = If(kind = VelratoBackupKind.Daily, DailyMark, AutoMark)
        Return SafeName(database) & mark &
               stampLocal.ToString(StampFormat, CultureInfo.InvariantCulture) &
               extension
    End Function

    ' يفكك اسم الملف، أو يعيد Nothing إن لم يكن نسخة تلقائية لهذه القاعدة.
    Public Shared Function TryParse(fullPath As String, database As String) As VelratoBackupFile
        ' Only the last extension is removed, so the dot inside "HH.mm" survives when the file has
        ' an extension such as ".bak".
        Dim baseName As String = Path.GetFileNameWithoutExtension(fullPath)
        Dim prefix As String = SafeName(database)

        For Each known As KeyValuePair(Of String, VelratoBackupKind) In
            {New KeyValuePair(Of String, VelratoBackupKind)(DailyMark, VelratoBackupKind.Daily),
             New KeyValuePair(Of String, VelratoBackupKind)(AutoMark, VelratoBackupKind.Interval)}
            Dim marker As String = prefix & known.Key
            ' The prefix goes through SafeName again, so it matches what FileName wrote; the
            ' comparison ignores case.
            If baseName.StartsWith(marker, StringComparison.OrdinalIgnoreCase) Then
                Dim stampPart As String = baseName.Substring(marker.Length)
                Dim stamp As DateTime
                ' The rest of the name must be exactly the stamp; any extra suffix makes parsing
                ' fail, and the file is skipped.
                If DateTime.TryParseExact(stampPart, StampFormat,
                                          CultureInfo.InvariantCulture,
                                          Globalization.DateTimeStyles.None,
                                          stamp) Then
                    ' Database keeps the raw argument, not the cleaned prefix.
                    Return New VelratoBackupFile With {
                        .FullPath = fullPath,
                        .Database = database,
                        .Kind = known.Value,
                        .StampLocal = stamp
                    }
                End If
            End If
        Next

        Return Nothing
    End Function

    ' أي نوع من النسخ مستحق الآن، أو Nothing إن لم يستحق شيء.
    Public Shared Function NextDue(schedule As VelratoBackupSchedule,
                                   files As IEnumerable(Of VelratoBackupFile),
                                   nowLocal As DateTime) As VelratoBackupKind?
        If schedule Is Nothing OrElse schedule.Stopped Then
            Return Nothing
        End If

        ' A null list counts as empty; it is materialised because it is read more than once.
        Dim existing As List(Of VelratoBackupFile) = If(files, Enumerable.Empty(Of VelratoBackupFile)()).ToList()

        ' Daily wins over Interval. It is due once today's time reaches DailyTime and no daily
        ' backup from today is stamped at or after DailyTime: with DailyTime 02:00, now 09:30, and
        ' only a daily stamped 01:50 today, Daily is due.
        If nowLocal.TimeOfDay >= schedule.DailyTime AndAlso
           Not existing.Any(Function(f) f.Kind = VelratoBackupKind.Daily AndAlso
                                        f.StampLocal.Date = nowLocal.Date AndAlso
                                        f.StampLocal.TimeOfDay >= schedule.DailyTime) Then
            Return VelratoBackupKind.Daily
        End If

        ' المتكررة: بعد مرور الفترة على آخر نسخة.
        If schedule.IntervalHours > 0 Then
            ' The latest stamp of any kind counts, dailies included; with no files MinValue makes
            ' Interval due at once.
            Dim lastAutomatic As DateTime = If(existing.Count = 0,
                                               DateTime.MinValue,
                                               existing.Max(Function(f) f.StampLocal))
            ' With IntervalHours 6 and the last backup at 08:00, 13:59 gives nothing and 14:00
            ' gives Interval.
            If nowLocal - lastAutomatic >= TimeSpan.FromHours(schedule.IntervalHours) Then
                Return VelratoBackupKind.Interval
            End If
        End If

        Return Nothing
    End Function

    ' النسخ التي تسقط بسياسة الاحتفاظ.
    Public Shared Function FilesToDelete(schedule As VelratoBackupSchedule,
                                         files As IEnumerable(Of VelratoBackupFile),
                                         nowLocal As DateTime) As List(Of VelratoBackupFile)
        ' Oldest first, so Last is the newest backup.
        Dim ordered As List(Of VelratoBackupFile) =
            If(files, Enumerable.Empty(Of VelratoBackupFile)()).OrderBy(Function(f) f.StampLocal).ToList()
        Dim result As New List(Of VelratoBackupFile)()
        If ordered.Count = 0 Then
            Return result
        End If

        ' أحدث نسخة لا تُحذف أبدا.
        Dim newest As VelratoBackupFile = ordered.Last()

        ' A null schedule keeps 7 days; a KeepDays below 1 is raised to 1.
        Dim keepDaysCount As Integer = If(schedule Is Nothing, 7, Math.Max(1, schedule.KeepDays))
        ' The window includes today: KeepDays 7 on the 10th starts at midnight on the 4th.
        Dim dailyWindowStart As Date = nowLocal.Date.AddDays(-(keepDaysCount - 1))
        ' This is the first day of the month eleven months back, so with 12 and a June date the
        ' window starts on the first of the previous July.
        Dim monthlyWindowStart As Date = New Date(nowLocal.Year, nowLocal.Month, 1).AddMonths(-(VelratoBackupSchedule.MonthlyKeepMonths - 1))

        ' آخر نسخة يومية من كل شهر تبقى.
        Dim keptByMonth As New HashSet(Of VelratoBackupFile)(
            From f In ordered
            Where f.Kind = VelratoBackupKind.Daily AndAlso f.StampLocal >= monthlyWindowStart
            Group By Key = f.StampLocal.Year * 100 + f.StampLocal.Month
            Into grouped = Group
            Select grouped.OrderBy(Function(item) item.StampLocal).Last())

        For Each backup As VelratoBackupFile In ordered
            ' The newest backup is kept whatever its kind or age, matched by reference.
            If ReferenceEquals(backup, newest) Then
                Continue For
            End If

            Dim keep As Boolean
            If backup.Kind = VelratoBackupKind.Daily Then
                ' A daily backup stays if it is inside the daily window or is the last daily of
                ' its month inside the monthly window.
                keep = backup.StampLocal >= dailyWindowStart OrElse keptByMonth.Contains(backup)
            Else
                ' Interval backups stay while 48 hours or less old; KeepDays does not apply to
                ' them.
                keep = (nowLocal - backup.StampLocal) <=
                    TimeSpan.FromHours(VelratoBackupSchedule.IntervalKeepHours)
            End If

            If Not keep Then
                result.Add(backup)
            End If
        Next

        ' Only the list is returned, and the caller deletes the files.
        Return result
    End Function

End Class
