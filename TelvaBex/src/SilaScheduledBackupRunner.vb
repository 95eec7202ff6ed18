' Runs one scheduled SQL Server backup cycle plus its lookups, leaving naming and retention
' decisions to SilaBackupPolicy. ReadSchedule yields the schedule and ResolveFolder the folder,
' which Run takes as arguments. Run writes the full backup, prunes the folder through ListFiles
' and the policy, and for daily backups hands the file to CopyToSecondPath, which zips it
' elsewhere with its own count-based pruning. Failures in Run and CopyToSecondPath come back as
' text built with Describe rather than thrown.
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Compression

''' <summary>
''' <para>محرك النسخ الاحتياطي المجدول.</para>
''' <para>الأحكام (ما هو موجود، ما يُحذف، ما الاسم) في <see cref="SilaBackupPolicy"/>.
''' هذا الصنف: قراءة الجدولة من الخادم، تنفيذ النسخ، الحذف حسب الاحتفاظ،
''' والنسخة اليومية المضغوطة للمسار الثاني.</para>
''' </summary>
Partial Public NotInheritable Class SilaScheduledBackupRunner
    Private Sub New()
    End Sub

    ''' <summary>
    ''' يسرد ملفات النسخ المعروفة (التي يقبلها <see cref="SilaBackupPolicy.TryParse"/>) في المجلد
    ''' لقاعدة البيانات المعطاة.
    ''' </summary>
    Public Shared Function ListFiles(folder As String, database As String) As List(Of SilaBackupFile)
        ' Returned empty, never null, when the folder is blank or absent.
        Dim list As New List(Of SilaBackupFile)()
        If String.IsNullOrWhiteSpace(folder) OrElse Not Directory.Exists(folder) Then
            Return list
        End If
        ' The wildcard only narrows the scan by name prefix; TryParse decides membership, and
        ' files it rejects are skipped.
        For Each f In Directory.GetFiles(folder, SilaBackupPolicy.SafeName(database) & "_Sila*.bak")
            Dim info = SilaBackupPolicy.TryParse(f, database)
            If info IsNot Nothing Then list.Add(info)
        Next
        Return list
    End Function

    ''' <summary>
    ''' هل مسار النسخ يصلح؟ إن كان مساراً شبكياً أو كان الخادم هو هذا الجهاز يُنشأ المجلد ويُعاد؛
    ''' وإلا يُعاد نص فارغ مع سبب الرفض.
    ''' </summary>
    Public Shared Function ResolveFolder(masterConnectionString As String, preferredFolder As String, ByRef reason As String) As String
        reason = String.Empty
        Dim serverHost As String
        ' Connection or query failures here are not caught and reach the caller.
        Using connection As New SqlConnection(masterConnectionString)
            connection.Open()
            ' Asks the instance for the physical NetBIOS name of the machine hosting it.
            Using command As New SqlCommand("SELECT CONVERT(nvarchar(128), SERVERPROPERTY('ComputerNamePhysicalNetBIOS'))", connection)
                serverHost = Convert.ToString(command.ExecuteScalar())
            End Using
        End Using
        ' A UNC path is accepted whatever the server; a local path only when the server is this
        ' machine, compared case-insensitively. Example: server DBHOST on machine PC1 rejects
        ' D:\Backups but accepts \\nas\share\backups.
        If preferredFolder.StartsWith("\\", StringComparison.Ordinal) OrElse
           String.Equals(serverHost, Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then
            Directory.CreateDirectory(preferredFolder)
            Return preferredFolder
        End If
        reason = "قاعدة البيانات على جهاز آخر («" & serverHost & "»)؛ النسخ التلقائي يعمل على جهاز SQL Server أو بمسار شبكي في «مسار مشاركة البيانات»."
        Return String.Empty
    End Function

    ''' <summary>
    ''' <para>دورة تلقائية واحدة: نسخة كاملة، ثم حذف ما تجاوز الاحتفاظ، ثم النسخة اليومية المضغوطة للمسار الثاني.
    ''' لا ترمي استثناءات ‎—‎ كل خطأ يُعاد نصياً في <see cref="SilaScheduledBackupResult.State"/>.</para>
    ''' <para>إن مُرّر <paramref name="registryConnectionString"/> تُعالج القاعدة أولاً قبل النسخ
    ''' (شعار الخادم من #131).</para>
    ''' </summary>
    Public Shared Function Run(masterConnectionString As String, database As String,
                               folder As String, schedule As SilaBackupSchedule,
                               kind As SilaBackupKind, nowLocal As DateTime,
                               Optional registryConnectionString As String = Nothing) As SilaScheduledBackupResult
        Dim result As New SilaScheduledBackupResult()
        ' The name comes from database, kind and local time, so two runs mapping to the same name
        ' collide and the second is refused rather than overwriting.
        Dim target = Path.Combine(folder, SilaBackupPolicy.FileName(database, kind, nowLocal, ".bak"))
        If File.Exists(target) Then
            result.State = "توجد نسخة بهذا الاسم بالفعل؛ لم يتم استبدال النسخة السابقة."
            Return result
        End If

        Try
            ' The heal step needs the database itself, so the master connection string is copied
            ' with its initial catalog set to the database.
            If Not String.IsNullOrWhiteSpace(registryConnectionString) Then
                ' شعار #131 — يُصلح قبل أي نسخ.
                If SilaDatabaseRecoveryGuard.TryHealBeforeBackup(
                        New SqlConnectionStringBuilder(masterConnectionString) With {.InitialCatalog = database}.ConnectionString,
                        registryConnectionString) Then
                    Trace.WriteLine("Sila backup: LOG_FULL_HEALED")
                End If
            End If
            BackupDatabase(masterConnectionString, database, target)
            result.Succeeded = True
            result.FilePath = target
            result.State = (If(kind = SilaBackupKind.Daily, "نسخة يومية", "نسخة دورية")) & " " &
                nowLocal.ToString("yyyy/MM/dd HH:mm", Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception
            ' A partial target is removed, otherwise the next run would find it and return early
            ' at the existence check.
            result.State = "تعذر النسخ: " & Describe(ex)
            Try
                If File.Exists(target) Then File.Delete(target)
            Catch
            End Try
            ' Returning here skips retention and the second copy, so nothing is pruned after a
            ' failed backup.
            Return result
        End Try

        ' [1] حذف ما تجاوز الاحتفاظ.
        Try
            ' Listed after the new backup exists, so the policy sees it too; Deleted counts only
            ' files actually removed.
            For Each old In SilaBackupPolicy.FilesToDelete(schedule, ListFiles(folder, database), nowLocal)
                Try
                    File.Delete(old.FullPath)
                    result.Deleted += 1
                Catch
                End Try
            Next
        Catch
        End Try

        ' [2] النسخة اليومية المضغوطة للمسار الثاني.
        If kind = SilaBackupKind.Daily AndAlso Not String.IsNullOrWhiteSpace(schedule.SecondPath) Then
            ' Second-copy failures are reported separately and leave Succeeded unchanged.
            result.SecondCopyState = CopyToSecondPath(target, schedule, database, nowLocal)
        End If

        Return result
    End Function

    ''' <summary>
    ''' <para>ينسخ الملف الاحتياطي مضغوطاً <c>.zip</c> إلى <see cref="SilaBackupSchedule.SecondPath"/>.</para>
    ''' <para>الكتابة عبر ملف <c>.part</c> ثم تغيير الاسم، ثم يُحتفظ بأحدث النسخ بعدد أيام الاحتفاظ.</para>
    ''' </summary>
    Public Shared Function CopyToSecondPath(bakPath As String, schedule As SilaBackupSchedule,
                                            database As String, nowLocal As DateTime) As String
        Try
            ' هل جذر المسار متاح ‎—‎ حرف القرص موجود أو مجلد الشبكة يُفتح؟ لو لم يكن نتخطى.
            Dim root = System.IO.Path.GetPathRoot(schedule.SecondPath)
            ' GetPathRoot gives an empty string for a relative path and the server share for a UNC
            ' path, so an unreachable share is detected before any write.
            If String.IsNullOrEmpty(root) OrElse Not Directory.Exists(root) Then
                Return "المسار الثاني غير متاح الآن (" & schedule.SecondPath & ")؛ يُعاد مع النسخة اليومية التالية."
            End If
            Dim folder = Path.Combine(schedule.SecondPath, SilaBackupPolicy.SafeName(database))
            Directory.CreateDirectory(folder)
            Dim target = Path.Combine(folder, SilaBackupPolicy.FileName(database, SilaBackupKind.Daily, nowLocal, ".zip"))
            Dim part = target & ".part"
            ' The archive is disposed before the rename, so the zip is complete when its final
            ' name appears; an interrupted write leaves only the .part file.
            Using stream = File.Create(part), zip As New ZipArchive(stream, ZipArchiveMode.Create)
                Dim entry = zip.CreateEntry(Path.GetFileName(bakPath), CompressionLevel.Optimal)
                Using src = File.OpenRead(bakPath), dst = entry.Open()
                    src.CopyTo(dst)
                End Using
            End Using
            ' File.Move fails when the destination exists, so an existing zip with the same name
            ' is removed first.
            If File.Exists(target) Then File.Delete(target)
            File.Move(part, target)
            ' Retention counts files, not calendar days: keep is at least 1, and with KeepDays 7
            ' and nine zips sorted newest first, the two oldest are deleted.
            Dim keep = Math.Max(1, schedule.KeepDays)
            Dim files = Directory.GetFiles(folder, SilaBackupPolicy.SafeName(database) & "_SilaDaily_*.zip") _
                .Select(Function(f) SilaBackupPolicy.TryParse(f, database)) _
                .Where(Function(f) f IsNot Nothing) _
                .OrderByDescending(Function(f) f.StampLocal) _
                .ToList()
            ' A failed delete is ignored so the remaining deletions and the success message still
            ' happen.
            For Each old In files.Skip(keep)
                Try
                    File.Delete(old.FullPath)
                Catch
                End Try
            Next
            Return "نسخة ثانية في " & schedule.SecondPath
        Catch ex As Exception
            Return "تعذر النسخ إلى المسار الثاني: " & Describe(ex)
        End Try
    End Function

    ''' <summary>
    ''' <para>تقليص ملف سجل المعاملات في قاعدة بوضع الاسترداد البسيط (3) فقط، إذا تجاوز حجمه
    ''' 4096 ميغابايت وكان المستخدم منه أقل من 10٪؛ يُقلَّص إلى 1024 ميغابايت. أي خطأ يُتجاهل.</para>
    ''' </summary>
    Private Shared Sub TrimOversizedLog(connectionString As String)
        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                Using command As New SqlClient.SqlCommand(
                        "IF EXISTS(SELECT 1 FROM sys.databases WHERE database_id=DB_ID() AND recovery_model=3) BEGIN DECLARE @name sysname,@sizeMb bigint,@usedMb bigint; SELECT TOP(1) @name=f.name,@sizeMb=CONVERT(bigint,f.size)/128,@usedMb=CONVERT(bigint,FILEPROPERTY(f.name,'SpaceUsed'))/128 FROM sys.database_files f WHERE f.type=1 ORDER BY f.size DESC; IF @name IS NOT NULL AND @sizeMb>4096 AND @usedMb*10<@sizeMb BEGIN CHECKPOINT; DBCC SHRINKFILE(@name,1024) WITH NO_INFOMSGS; END END", connection)
                    command.CommandTimeout = 300
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

    Private Shared Sub Execute(connection As SqlConnection, sql As String, bakPath As String)
        Using command As New SqlCommand(sql, connection)
            ' Zero removes the command timeout, since a backup can outlast the default.
            command.CommandTimeout = 0
            ' The path goes in as a parameter, so the SQL text refers to @path instead of
            ' embedding it.
            command.Parameters.Add("@path", SqlDbType.NVarChar, 4000).Value = bakPath
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Only an error number or type name reaches the status text, never the message. Example: a
    ''' SqlException numbered 3201 becomes "SQL 3201".
    ''' </summary>
    Private Shared Function Describe(ex As Exception) As String
        Dim sql = TryCast(ex, SqlException)
        Return If(sql IsNot Nothing, "SQL " & sql.Number.ToString(Globalization.CultureInfo.InvariantCulture), ex.GetType().Name)
    End Function

    ''' <summary>اقرأ جدولة النسخ من إعدادات البرنامج (الأعمدة الناقصة تُقرأ فارغة).</summary>
    Public Shared Function ReadSchedule(companyConnectionString As String) As SilaBackupSchedule
        Using connection As New SqlClient.SqlConnection(companyConnectionString)
            connection.Open()
            ' These stay DBNull when no settings row matches, and FromValues builds the schedule
            ' from them.
            Dim paused As Object = DBNull.Value
            Dim path As Object = DBNull.Value
            Dim daily As Object = DBNull.Value
            Dim interval As Object = DBNull.Value
            Dim keep As Object = DBNull.Value
            ' BuildScheduleSql disposes its own reader first, as a SqlConnection allows one open
            ' reader by default.
            Using command As New SqlClient.SqlCommand(BuildScheduleSql(connection), connection) With {.CommandTimeout = 15}
                Using reader = command.ExecuteReader()
                    If reader.Read() Then
                        paused = reader("StopAutoBackup")
                        path = reader("BackupPath")
                        daily = reader("BackupDailyTime")
                        interval = reader("BackupIntervalHours")
                        keep = reader("BackupKeepDays")
                    End If
                End Using
            End Using
            ' FromValues takes the values in a different order than they are read.
            Return SilaBackupSchedule.FromValues(paused, daily, interval, keep, path)
        End Using
    End Function

    Private Shared Function BuildScheduleSql(connection As SqlConnection) As String
        ' Records which of the five schedule columns exist in dbo.TblProgSetting, ignoring case.
        Dim present As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using command As New SqlCommand(
                "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblProgSetting')" &
                " AND name IN (N'StopAutoBackup',N'BackupPath',N'BackupDailyTime',N'BackupIntervalHours',N'BackupKeepDays')",
                connection)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    present.Add(reader.GetString(0))
                End While
            End Using
        End Using
        Dim columns = {"StopAutoBackup", "BackupPath", "BackupDailyTime", "BackupIntervalHours", "BackupKeepDays"}
        ' Missing columns become a typed NULL under the same alias, so ReadSchedule can read every
        ' column by name. Example: without BackupKeepDays the list ends with CAST(NULL AS
        ' sql_variant) AS [BackupKeepDays].
        Dim selected = columns.Select(Function(c) If(present.Contains(c), "[" & c & "]", "CAST(NULL AS sql_variant) AS [" & c & "]"))
        ' Takes the first row whose ProgGroupNo is 0 or NULL, ordered by IDNumber; those two
        ' columns are not checked and must exist.
        Return "SELECT TOP(1) " & String.Join(",", selected) & " FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"
    End Function
End Class
