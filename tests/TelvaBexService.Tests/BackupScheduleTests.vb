' Checks the backup schedule: how stored values are read, falling back to defaults for values out
' of range; which kind of copy NextDue says is due; and which files FilesToDelete picks for
' removal. Copies are made as file names and parsed back, so the tests go through the same name
' format the policy reads.
Imports TelvaBex.Service

Public Class BackupScheduleTests
    Private Shared Function Copy(kind As VelratoBackupKind, stamp As Date) As VelratoBackupFile
        Return VelratoBackupPolicy.TryParse(VelratoBackupPolicy.FileName("Shop 1", kind, stamp, ".bak"), "Shop 1")
    End Function

    <Fact>
    Public Sub StoredValuesOutOfRangeKeepTheDefaults()
        ' Trace: 1 marks the schedule stopped, "25:00" is not a valid time so 02:00 stays, 30
        ' hours falls back to 6, 0 days falls back to 7, and the path is trimmed.
        Dim schedule = VelratoBackupSchedule.FromValues(1, "25:00", 30, 0, " D:\Copies ")
        Assert.True(schedule.Stopped)
        Assert.Equal(New TimeSpan(2, 0, 0), schedule.DailyTime)
        Assert.Equal(6, schedule.IntervalHours)
        Assert.Equal(7, schedule.KeepDays)
        Assert.Equal("D:\Copies", schedule.SecondPath)
        Assert.Equal(New TimeSpan(3, 30, 0), VelratoBackupSchedule.FromValues(DBNull.Value, "3:30", Nothing, Nothing, Nothing).DailyTime)
    End Sub

    <Fact>
    Public Sub DailyComesFirstThenTheIntervalFromTheNewestCopy()
        Dim schedule = VelratoBackupSchedule.FromValues(0, "02:00", 6, 7, Nothing)
        Dim now = New Date(2026, 5, 10, 9, 0, 0)
        ' At 09:00, a daily copy from 01:30 comes before the 02:00 slot, so a daily is still due.
        ' A copy from 04:00 satisfies it, and the interval falls due six hours after it, at 10:00.
        Assert.Equal(VelratoBackupKind.Daily, VelratoBackupPolicy.NextDue(schedule, {Copy(VelratoBackupKind.Daily, now.Date.AddHours(1.5))}, now))
        Dim daily = Copy(VelratoBackupKind.Daily, now.Date.AddHours(4))
        Assert.Null(VelratoBackupPolicy.NextDue(schedule, {daily}, now))
        Assert.Equal(VelratoBackupKind.Interval, VelratoBackupPolicy.NextDue(schedule, {daily}, now.AddHours(1)))
        schedule.Stopped = True
        ' A stopped schedule reports nothing due, even with no copies.
        Assert.Null(VelratoBackupPolicy.NextDue(schedule, {}, now))
    End Sub

    <Fact>
    Public Sub RetentionKeepsRecentDailiesMonthEndsAndTheNewest()
        Dim schedule = VelratoBackupSchedule.FromValues(0, "02:00", 6, 7, Nothing)
        Dim now = New Date(2026, 5, 10, 9, 0, 0)
        Dim oldInterval = Copy(VelratoBackupKind.Interval, now.AddHours(-49))
        Dim freshInterval = Copy(VelratoBackupKind.Interval, now.AddHours(-47))
        Dim earlyApril = Copy(VelratoBackupKind.Daily, New Date(2026, 4, 3, 2, 0, 0))
        Dim lateApril = Copy(VelratoBackupKind.Daily, New Date(2026, 4, 28, 2, 0, 0))
        Dim lastYear = Copy(VelratoBackupKind.Daily, New Date(2025, 4, 28, 2, 0, 0))
        Dim recentDaily = Copy(VelratoBackupKind.Daily, now.Date.AddDays(-6).AddHours(2))
        ' Kept: the interval copy 47 hours old, the last April daily and the daily six days old.
        ' Deleted, oldest first: last year's copy, the early April daily and the interval copy 49
        ' hours old.
        Dim doomed = VelratoBackupPolicy.FilesToDelete(schedule, {oldInterval, freshInterval, earlyApril, lateApril, lastYear, recentDaily}, now)
        Assert.Equal({lastYear, earlyApril, oldInterval}, doomed)
        ' A lone interval copy 30 days old is the newest one, so it is kept.
        Assert.Empty(VelratoBackupPolicy.FilesToDelete(schedule, {Copy(VelratoBackupKind.Interval, now.AddDays(-30))}, now))
    End Sub
End Class
