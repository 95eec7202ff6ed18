' Runs one scheduled backup of a database and manages the files it leaves behind. ResolveFolder
' decides whether a preferred folder can be written by the server from this machine. Run writes
' the .bak, deletes what VelratoBackupPolicy.FilesToDelete picks from ListFiles, and for daily
' backups zips a copy into the second path through CopyToSecondPath. ReadSchedule supplies the
' schedule settings and tolerates missing setting columns. Failures come back as short result text
' built by Describe, never as exceptions from Run or CopyToSecondPath.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression

''' <summary>ينفّذ النسخة التلقائية المجدولة لقاعدة البيانات. تُنفَّذ أوامر النسخ باتصال
''' «master».</summary>
Partial Public NotInheritable Class VelratoScheduledBackupRunner

    ''' <summary>
    ''' Private constructor so no instances are created; every member of the class is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>كل ملفات نسخ قاعدة البيانات في مجلد ما (كل الفئات: دورية ويومية وما قبل
    ''' الحذف).</summary>
    Public Shared Function ListFiles(folder As String, [database] As String) As List(Of VelratoBackupFile)
        Dim result As New List(Of VelratoBackupFile)()
        ' A blank or missing folder yields an empty list instead of an exception, so cleanup then
        ' has nothing to delete.
        If String.IsNullOrWhiteSpace(folder) OrElse Not Directory.Exists(folder) Then Return result
        ' Matches only .bak files that start with the safe database name followed by _Velrato, so
        ' zip copies and other databases' files are left out.
        For Each item In Directory.GetFiles(folder, VelratoBackupPolicy.SafeName([database]) & "_Velrato*.bak")
            ' Names that TryParse rejects are skipped, so a stray file matching the pattern is
            ' never handed to cleanup.
            Dim parsed = VelratoBackupPolicy.TryParse(item, [database])
            If parsed IsNot Nothing Then result.Add(parsed)
        Next
        Return result
    End Function

    ''' <summary>يحدّد إن كان مسار الحفظ «المفضّل» قابلاً للاستخدام من حساب الخدمة.
    ''' عند تعذّره يُعيد نصاً فارغاً ويضع السبب في reason ليُعرض للمستخدم.</summary>
    Public Shared Function ResolveFolder(masterConnectionString As String,
                                         preferredFolder As String,
                                         ByRef reason As String) As String
        reason = String.Empty
        Dim serverHost As String
        Using connection As New SqlConnection(masterConnectionString)
            connection.Open()
            ' Asks SQL Server for the physical machine name it runs on, to compare with the
            ' machine running this service.
            Using probe As New SqlCommand("SELECT CONVERT(nvarchar(128), SERVERPROPERTY('ComputerNamePhysicalNetBIOS'))", connection)
                serverHost = Convert.ToString(probe.ExecuteScalar())
            End Using
        End Using
        ' BACKUP writes to a path on the server's own file system, so a local path names the same
        ' folder only when both run on one machine, while a UNC path is accepted in either case.
        If preferredFolder.StartsWith("\\", StringComparison.Ordinal) _
            OrElse String.Equals(serverHost, Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then
            Directory.CreateDirectory(preferredFolder)
            Return preferredFolder
        End If
        ' The message names the server host so the user can see which machine would hold the
        ' backup.
        reason = "قاعدة البيانات على جهاز آخر («" & serverHost & "»)؛ النسخ التلقائي يعمل على " &
                 "جهاز SQL Server أو بمسار شبكي في «مسار مشاركة البيانات»."
        Return String.Empty
    End Function

    ''' <summary>ينفّذ نسخة واحدة: ينشئها ثم يطبّق سياسة التنظيف والنسخة الثانية عند النجاح.
    ''' لا أخطاء تقنية خام في النتيجة.</summary>
    Public Shared Function Run(masterConnectionString As String,
                               [database] As String,
                               folder As String,
                               schedule As VelratoBackupSchedule,
                               kind As VelratoBackupKind,
                               nowLocal As DateTime,
                               Optional registryConnectionString As String = Nothing) As VelratoScheduledBackupResult
        Dim result As New VelratoScheduledBackupResult()
        Dim bakPath As String = Path.Combine(folder, VelratoBackupPolicy.FileName([database], kind, nowLocal, ".bak"))

        ' An existing file with the same name is never overwritten; Succeeded stays False and
        ' nothing else runs.
        If File.Exists(bakPath) Then
            result.State = "توجد نسخة بهذا الاسم بالفعل؛ لم يتم استبدال النسخة السابقة."
            Return result
        End If

        Try
            If Not String.IsNullOrWhiteSpace(registryConnectionString) Then
                ' The guard runs only when a registry connection string is given, and against the
                ' target database rather than master.
                Dim targetConnection As New SqlConnectionStringBuilder(masterConnectionString) With {
                    .InitialCatalog = [database]
                }
                If VelratoDatabaseRecoveryGuard.TryHealBeforeBackup(targetConnection.ConnectionString,
                                                                  registryConnectionString) Then
                End If
            End If
            BackupDatabase(masterConnectionString, [database], bakPath)
            result.Succeeded = True
            result.FilePath = bakPath
            ' For example, a daily run yields the daily label followed by the time as yyyy/MM/dd
            ' HH:mm with invariant digits.
            result.State = (If(kind = VelratoBackupKind.Daily, "نسخة يومية", "نسخة دورية")) & " " &
                           nowLocal.ToString("yyyy/MM/dd HH:mm", CultureInfo.InvariantCulture)
        Catch ex As Exception
            ' Only the SQL error number or exception type name reaches the state text.
            result.State = "تعذر النسخ: " & Describe(ex)
            Try
                ' A partial .bak from a failed run is removed so later listings never count it as
                ' a backup; delete errors are swallowed so the original failure text is kept.
                If File.Exists(bakPath) Then File.Delete(bakPath)
            Catch
            End Try
            Return result
        End Try

        Try
            ' Cleanup runs only after a successful backup, and the listing already includes the
            ' new file, so the policy sees it.
            For Each doomed In VelratoBackupPolicy.FilesToDelete(schedule,
                                                              ListFiles(folder, [database]),
                                                              nowLocal)
                ' Each delete is tried on its own; a locked file is skipped and not counted in
                ' Deleted.
                Try
                    File.Delete(doomed.FullPath)
                    result.Deleted += 1
                Catch
                End Try
            Next
        Catch
        End Try

        ' Only daily backups go to the second path, and only when one is configured.
        If kind = VelratoBackupKind.Daily AndAlso Not String.IsNullOrWhiteSpace(schedule.SecondPath) Then
            result.SecondCopyState = CopyToSecondPath(bakPath, schedule, [database], nowLocal)
        End If

        Return result
    End Function

    ''' <summary>ينسخ ملف ‎.bak بعد اكتماله مضغوطاً (zip) إلى مجلد «المسار الثاني» (مثل مجلد
    ''' مزامنة سحابية)، بعد التحقق من وجود جذر قرصه، ثم يُبقي فيه آخر النسخ اليومية فقط
    ''' بحسب عدد أيام الاحتفاظ.</summary>
    Public Shared Function CopyToSecondPath(bakPath As String,
                                             schedule As VelratoBackupSchedule,
                                             [database] As String,
                                             nowLocal As DateTime) As String
        Dim state As String
        Try
            ' For a drive path the root is the drive, and for a UNC path it is the share, so an
            ' unplugged drive or unreachable share gives a message instead of a failed copy.
            Dim driveRoot = Path.GetPathRoot(schedule.SecondPath)
            If String.IsNullOrEmpty(driveRoot) OrElse Not Directory.Exists(driveRoot) Then
                state = "المسار الثاني غير متاح الآن (" & schedule.SecondPath &
                        ")؛ يُعاد مع النسخة اليومية التالية."
                Return state
            End If
            ' Copies are grouped in a subfolder per database.
            Dim folder = Path.Combine(schedule.SecondPath, VelratoBackupPolicy.SafeName([database]))
            Directory.CreateDirectory(folder)

            Dim zipPath = Path.Combine(folder, VelratoBackupPolicy.FileName([database],
                                                                        VelratoBackupKind.Daily,
                                                                        nowLocal, ".zip"))
            ' النسخة الإضافية تُكتب بامتداد مؤقت (.part) ثم تُنقل إلى اسمها فور اكتمال
            ' الضغط، كي لا ترى أدوات المزامنة التي تقرأ المجلد نسخة ‎.zip ناقصة.
            Dim partPath = zipPath & ".part"
            Using zip = File.Create(partPath)
                ' Disposing the archive writes the zip's central directory, so the rename below
                ' must wait until these blocks close.
                Using archive As New ZipArchive(zip, ZipArchiveMode.Create)
                    Dim entry = archive.CreateEntry(Path.GetFileName(bakPath), CompressionLevel.Optimal)
                    Using source = File.OpenRead(bakPath)
                        Using sink = entry.Open()
                            source.CopyTo(sink)
                        End Using
                    End Using
                End Using
            End Using
            ' File.Move throws when the target exists, so an earlier zip with the same name is
            ' removed first.
            If File.Exists(zipPath) Then File.Delete(zipPath)
            File.Move(partPath, zipPath)

            ' KeepDays of zero or less still keeps one copy; with KeepDays 7 and nine zips, the
            ' two oldest are deleted.
            Dim keepDays = Math.Max(1, schedule.KeepDays)
            Dim existing = Directory.GetFiles(folder, VelratoBackupPolicy.SafeName([database]) & "_VelratoDaily_*.zip").
                Select(Function(f) VelratoBackupPolicy.TryParse(f, [database])).
                Where(Function(f) f IsNot Nothing).
                OrderByDescending(Function(f) f.StampLocal).
                ToList()
            ' The list is newest first, so Skip keeps the newest keepDays files, the zip just
            ' written among them.
            For Each doomed In existing.Skip(keepDays)
                Try
                    File.Delete(doomed.FullPath)
                Catch
                End Try
            Next
            state = "نسخة ثانية في " & schedule.SecondPath
        Catch ex As Exception
            ' Any failure here, including an unreadable .bak, only changes this text; the main
            ' backup result is unaffected.
            state = "تعذر النسخ إلى المسار الثاني: " & Describe(ex)
        End Try
        Return state
    End Function

    ''' <summary>يضغط ملف السجل في نموذج الاسترداد البسيط عندما يتجاوز 4096 ميجابايت
    ''' ويكون المستخدم منه أقل من العُشر.</summary>
    ''' <remarks>كل أخطائه تُمتص بـ Try/Catch لأنه خارج منطق النسخ: فشله لا يُفسد نسخة
    ''' اكتملت بنجاح.</remarks>
    Private Shared Sub TrimOversizedLog(connectionString As String)
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' recovery_model 3 is SIMPLE; sizes are in 8 KB pages, so dividing by 128 gives
                ' MB. An 8192 MB log with 500 MB used passes (5000 < 8192) and is shrunk toward
                ' 1024 MB; CHECKPOINT first lets the simple-model log free its inactive part.
                Using command As New SqlCommand(
                    "IF EXISTS(SELECT 1 FROM sys.databases WHERE database_id=DB_ID() AND recovery_model=3) " &
                    "BEGIN DECLARE @name sysname,@sizeMb bigint,@usedMb bigint; " &
                    "SELECT TOP(1) @name=f.name,@sizeMb=CONVERT(bigint,f.size)/128,@usedMb=CONVERT(bigint,FILEPROPERTY(f.name,'SpaceUsed'))/128 " &
                    "FROM sys.database_files f WHERE f.type=1 ORDER BY f.size DESC; " &
                    "IF @name IS NOT NULL AND @sizeMb>4096 AND @usedMb*10<@sizeMb BEGIN CHECKPOINT; DBCC SHRINKFILE(@name,1024) WITH NO_INFOMSGS; END END", connection)
                    ' Shrinking can be slow, so the timeout is raised to 300 seconds.
                    command.CommandTimeout = 300
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

    Private Shared Sub Execute(connection As SqlConnection,
                               sql As String,
                               bakPath As String)
        Using command As New SqlCommand(sql, connection)
            command.CommandTimeout = 0 ' بلا مهلة: النسخ قد يطول
            command.Parameters.Add("@path", SqlDbType.NVarChar, 4000).Value = bakPath
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Keeps raw messages out of the result: a SqlException becomes "SQL" plus its error number,
    ''' and anything else its type name, such as IOException.
    ''' </summary>
    Private Shared Function Describe(ex As Exception) As String
        Dim sql = TryCast(ex, SqlException)
        If sql IsNot Nothing Then Return "SQL " & sql.Number.ToString(CultureInfo.InvariantCulture)
        Return ex.GetType().Name
    End Function

    ''' <summary>يقرأ <c>TblProgSetting</c> ويُعيد قيم الجدولة. الأعمدة غير الموجودة في بعض
    ''' الإصدارات تُقرأ كقيم خالية بدلاً من الفشل.</summary>
    Public Shared Function ReadSchedule(companyConnectionString As String) As VelratoBackupSchedule
        Using connection As New SqlConnection(companyConnectionString)
            connection.Open()
            ' Defaults stay DBNull when the table has no matching row, so FromValues always
            ' receives five values.
            Dim stopValue As Object = DBNull.Value
            Dim pathValue As Object = DBNull.Value
            Dim dailyTimeValue As Object = DBNull.Value
            Dim hoursValue As Object = DBNull.Value
            Dim keepValue As Object = DBNull.Value
            Using command As New SqlCommand(BuildScheduleSql(connection), connection)
                command.CommandTimeout = 15
                Using reader = command.ExecuteReader()
                    ' Only the first row is read; the query already orders and limits it.
                    If reader.Read() Then
                        stopValue = reader("StopAutoBackup")
                        pathValue = reader("BackupPath")
                        dailyTimeValue = reader("BackupDailyTime")
                        hoursValue = reader("BackupIntervalHours")
                        keepValue = reader("BackupKeepDays")
                    End If
                End Using
            End Using
            ' FromValues takes the values in a different order from the read: stop, daily time,
            ' hours, keep days, then path.
            Return VelratoBackupSchedule.FromValues(stopValue, dailyTimeValue, hoursValue, keepValue, pathValue)
        End Using
    End Function

    Private Shared Function BuildScheduleSql(connection As SqlConnection) As String
        ' بعض إصدارات قاعدة البيانات تخلو من بعض الأعمدة؛ تُجلب المفقودة كقيم خالية.
        Dim existing As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' The probe reports which of the five setting columns exist in dbo.TblProgSetting.
        Using probe As New SqlCommand(
            "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblProgSetting') AND name IN " &
            "(N'StopAutoBackup',N'BackupPath',N'BackupDailyTime',N'BackupIntervalHours',N'BackupKeepDays')", connection)
            Using reader = probe.ExecuteReader()
                While reader.Read()
                    existing.Add(reader.GetString(0))
                End While
            End Using
        End Using
        ' A missing column becomes a NULL sql_variant under the same name, so the reader(name)
        ' lookups in ReadSchedule still work.
        Dim columns = {"StopAutoBackup", "BackupPath", "BackupDailyTime",
                       "BackupIntervalHours", "BackupKeepDays"}.
            Select(Function(c) If(existing.Contains(c), "[" & c & "]",
                                  "CAST(NULL AS sql_variant) AS [" & c & "]"))
        ' ProgGroupNo and IDNumber are not probed, so they must exist; rows with ProgGroupNo null
        ' or 0 qualify, lowest IDNumber first.
        Return "SELECT TOP(1) " & String.Join(",", columns) & " FROM dbo.TblProgSetting WHERE " &
               "ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"
    End Function

End Class
