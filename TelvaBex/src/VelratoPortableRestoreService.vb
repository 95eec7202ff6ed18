''' <summary>
''' <description>خدمة الاستعادة المحمولة: تعرض محتوى نسخة وتستعيدها عبر أوامر SQL النصية.</description>
''' </summary>
Public NotInheritable Class VelratoPortableRestoreService
    ''' <summary>
    ''' Wraps an identifier in brackets and doubles every closing bracket, so a]b becomes [a]]b].
    ''' Every database and login name that is spliced into statement text goes through here, because
    ''' those positions cannot take parameters.
    ''' </summary>
    Private Shared Function Q(ByVal value As String) As String
        Return "[" & value.Replace("]", "]]") & "]"
    End Function

    Private Shared Function Query(ByVal c As SqlClient.SqlConnection, ByVal sql As String, ByVal ParamArray args() As Object) As DataTable
        ' The timeout is 3600 seconds, one hour. The same limit applies to every BACKUP, RESTORE
        ' and CHECKDB sent through these helpers.
        Using cmd = New SqlClient.SqlCommand(sql, c) With {.CommandTimeout = 3600}
            For i = 0 To args.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
            Next
            Dim t As New DataTable
            ' Load consumes the whole reader before it is disposed, so the returned table stays
            ' usable after the command is gone.
            Using r = cmd.ExecuteReader()
                t.Load(r)
            End Using
            Return t
        End Using
    End Function

    ''' <summary>
    ''' Binds parameters the same way as Query, for batches whose results are not read. Any error
    ''' raised inside the batch surfaces as a SqlException.
    ''' </summary>
    Private Shared Sub Execute(ByVal c As SqlClient.SqlConnection, ByVal sql As String, ByVal ParamArray args() As Object)
        Using cmd = New SqlClient.SqlCommand(sql, c) With {.CommandTimeout = 3600}
            For i = 0 To args.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Points any connection string at master with pooling off. Server-level statements then run
    ''' outside the database being restored, and each Open gets its own physical connection.
    ''' </summary>
    Public Shared Function MasterConnection(ByVal connectionString As String) As String
        Return New SqlClient.SqlConnectionStringBuilder(connectionString) With {.InitialCatalog = "master", .Pooling = False}.ConnectionString
    End Function

    ''' <summary>
    ''' When the server runs on this machine, copies the backup into a new per-call folder that the
    ''' server's service account can read, and returns the copy's path. Otherwise it returns source
    ''' unchanged. A returned staged path is meant to be passed to DeleteStagedBackup afterwards.
    ''' </summary>
    Public Shared Function StageLocalBackup(ByVal connectionString As String, ByVal source As String) As String
        Using c = New SqlClient.SqlConnection(MasterConnection(connectionString))
            c.Open()
            ' Compares the server's physical NetBIOS name with this machine's name, ignoring case.
            ' A mismatch means the server is on another machine, where a local copy could not be
            ' read.
            If Not String.Equals(
                Convert.ToString(Query(c, "SELECT SERVERPROPERTY('ComputerNamePhysicalNetBIOS')").Rows(0)(0)),
                Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then Return source
            ' Picks the service whose process id equals the running server process. That service's
            ' account gets read access on the staging folder below.
            Dim serviceStart = Convert.ToString(Query(c, "SELECT service_account FROM sys.dm_server_services WHERE process_id=CONVERT(int,SERVERPROPERTY('ProcessID'))").Rows(0)(0))
            Dim roots = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "RestoreStaging")
            IO.Directory.CreateDirectory(roots)
            ' Refuses a staging root that is a reparse point, such as a junction or symbolic link,
            ' so the copy lands only under the real folder path.
            If (IO.File.GetAttributes(roots) And IO.FileAttributes.ReparsePoint) <> 0 Then Throw New IO.IOException("مجلد تجهيز الاستعادة غير صالح.")
            ' The "N" format gives 32 lowercase hex characters. DeleteStagedBackup's folder-name
            ' pattern depends on exactly this shape.
            Dim folder = IO.Path.Combine(roots, Guid.NewGuid().ToString("N"))
            IO.Directory.CreateDirectory(folder)
            If (IO.File.GetAttributes(folder) And IO.FileAttributes.ReparsePoint) <> 0 Then Throw New IO.IOException("مجلد تجهيز الاستعادة غير صالح.")
            Dim rights = New Security.AccessControl.DirectorySecurity()
            ' Turns off inheritance and discards inherited rules, so only the three rules added
            ' below apply. The current user and LocalSystem get full control and the service
            ' account gets read-and-execute. The inherit flags carry these rules down to the
            ' copied file.
            rights.SetAccessRuleProtection(True, False)
            Dim inherit = Security.AccessControl.InheritanceFlags.ContainerInherit Or Security.AccessControl.InheritanceFlags.ObjectInherit
            rights.AddAccessRule(New Security.AccessControl.FileSystemAccessRule(Security.Principal.WindowsIdentity.GetCurrent().User, Security.AccessControl.FileSystemRights.FullControl, inherit, Security.AccessControl.PropagationFlags.None, Security.AccessControl.AccessControlType.Allow))
            rights.AddAccessRule(New Security.AccessControl.FileSystemAccessRule(New Security.Principal.SecurityIdentifier(Security.Principal.WellKnownSidType.LocalSystemSid, Nothing), Security.AccessControl.FileSystemRights.FullControl, inherit, Security.AccessControl.PropagationFlags.None, Security.AccessControl.AccessControlType.Allow))
            rights.AddAccessRule(New Security.AccessControl.FileSystemAccessRule(serviceStart, Security.AccessControl.FileSystemRights.ReadAndExecute, inherit, Security.AccessControl.PropagationFlags.None, Security.AccessControl.AccessControlType.Allow))
            IO.Directory.SetAccessControl(folder, rights)
            Dim staged = IO.Path.Combine(folder, "backup.bak")
            ' The False argument makes Copy throw if backup.bak already exists, rather than
            ' overwrite it.
            IO.File.Copy(source, staged, False)
            Return staged
        End Using
    End Function

    ''' <summary>
    ''' Deletes only a path shaped exactly as StageLocalBackup builds it: backup.bak inside a
    ''' 32-hex-character folder directly under the staging root. Blank or differently shaped paths
    ''' are ignored without error, and the folder is removed only when it is left empty.
    ''' </summary>
    Public Shared Sub DeleteStagedBackup(ByVal path As String)
        If String.IsNullOrWhiteSpace(path) Then Return
        Dim roots = IO.Path.GetFullPath(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "RestoreStaging"))
        Dim full = IO.Path.GetFullPath(path)
        Dim folder = IO.Path.GetDirectoryName(full)
        If String.Equals(IO.Path.GetDirectoryName(folder), roots, StringComparison.OrdinalIgnoreCase) AndAlso Text.RegularExpressions.Regex.IsMatch(IO.Path.GetFileName(folder), "^[a-f0-9]{32}$") AndAlso IO.Path.GetFileName(full) = "backup.bak" Then
            If IO.File.Exists(full) Then IO.File.Delete(full)
            If IO.Directory.Exists(folder) AndAlso IO.Directory.GetFileSystemEntries(folder).Length = 0 Then IO.Directory.Delete(folder)
        End If
    End Sub

    ''' <summary>
    ''' Turns a major version into a year label for messages, so 15 gives "2019". Any unlisted major
    ''' gives a parenthesised text with the number formatted in invariant culture.
    ''' </summary>
    Friend Shared Function SqlYear(ByVal major As Integer) As String
        Select Case major
            Case 11 : Return "2012"
            Case 12 : Return "2014"
            Case 13 : Return "2016"
            Case 14 : Return "2017"
            Case 15 : Return "2019"
            Case 16 : Return "2022"
            Case 17 : Return "2025"
            Case Else : Return "(الإصدار " & major.ToString(Globalization.CultureInfo.InvariantCulture) & ")"
        End Select
    End Function

    ''' <summary>
    ''' Scans the registry for local instances whose version is at least backupMajor, then builds
    ''' the same message as the three-argument overload.
    ''' </summary>
    Friend Shared Function NewerBackupMessage(ByVal backupMajor As Integer, ByVal serverMajor As Integer) As String
        Return NewerBackupMessage(backupMajor, serverMajor, LocalInstancesAtLeast(backupMajor))
    End Function

    ''' <summary>
    ''' Builds a two-part message. The first part states the version mismatch, for example
    ''' backupMajor 16 against serverMajor 15 gives 2022 against 2019. The second part lists
    ''' suitable local instances, or gives alternative advice when newer is Nothing or empty.
    ''' </summary>
    Friend Shared Function NewerBackupMessage(ByVal backupMajor As Integer, ByVal serverMajor As Integer, ByVal newer As IList(Of String)) As String
        Dim text = "هذه النسخة من SQL Server " & SqlYear(backupMajor) & "، ومحرك قاعدة البيانات الحالي أقدم (SQL Server " & SqlYear(serverMajor) & ")." & vbCrLf &
            "SQL Server لا يستعيد نسخة أحدث على محرك أقدم؛ يلزم SQL Server " & SqlYear(backupMajor) & " أو أحدث."
        If newer IsNot Nothing AndAlso newer.Count > 0 Then
            text += vbCrLf & "على هذا الجهاز محرك أحدث يصلح للاستعادة: " & String.Join("، ", newer) & "." & vbCrLf &
                "لنقل سيلا إليه تواصل مع دعم سيلا؛ تُنقل الشركات كلها معًا مع إعدادات الاتصال، ولا تُنقل شركة واحدة وحدها."
        Else
            text += vbCrLf & "الحل: خذ النسخة من جهاز عليه SQL Server " & SqlYear(serverMajor) & " أو أقدم، أو حدّث محرك قاعدة البيانات على هذا الجهاز بمساعدة دعم سيلا."
        End If
        Return text
    End Function

    ''' <summary>
    ''' Returns the exception instead of throwing it, so callers write Throw
    ''' NewerBackupFailure(...). The instance list is scanned once and shared by both the message
    ''' and the exception.
    ''' </summary>
    Friend Shared Function NewerBackupFailure(ByVal backupMajor As Integer, ByVal serverMajor As Integer) As VelratoNewerBackupException
        Dim newer = LocalInstancesAtLeast(backupMajor)
        Return New VelratoNewerBackupException(NewerBackupMessage(backupMajor, serverMajor, newer), backupMajor, serverMajor, newer)
    End Function

    ''' <summary>
    ''' Reads both the 64-bit and 32-bit registry views and keeps instances whose Setup version
    ''' major is at least the given major. The default MSSQLSERVER instance is labelled "." and
    ''' others ".\name". Duplicate labels across the two views are dropped, and any exception ends
    ''' the scan and returns what was collected so far.
    ''' </summary>
    Private Shared Function LocalInstancesAtLeast(ByVal major As Integer) As System.Collections.Generic.List(Of String)
        Dim found As New List(Of String)()
        Try
            For Each view In New Microsoft.Win32.RegistryView() {Microsoft.Win32.RegistryView.Registry64, Microsoft.Win32.RegistryView.Registry32}
                Using baseKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, view)
                    Using namesKey As Microsoft.Win32.RegistryKey = baseKey.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL")
                        If namesKey Is Nothing Then Continue For
                        For Each instanceName In namesKey.GetValueNames()
                            ' Each value under Instance Names maps an instance name to an instance
                            ' id, and that id names the key holding Setup\Version.
                            Dim instanceId = Convert.ToString(namesKey.GetValue(instanceName))
                            Using setupKey As Microsoft.Win32.RegistryKey = baseKey.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\" & instanceId & "\Setup")
                                ' A missing Setup key yields an empty string, which fails
                                ' TryParse, so the instance is skipped.
                                Dim rawVersion = If(setupKey Is Nothing, "", Convert.ToString(setupKey.GetValue("Version")))
                                Dim sqlVersion As System.Version = Nothing
                                If System.Version.TryParse(rawVersion, sqlVersion) AndAlso sqlVersion.Major >= major Then
                                    Dim label = (If(String.Equals(instanceName, "MSSQLSERVER", StringComparison.OrdinalIgnoreCase), ".", ".\" & instanceName)) & " (SQL Server " & SqlYear(sqlVersion.Major) & ")"
                                    If Not found.Contains(label) Then found.Add(label)
                                End If
                            End Using
                        Next
                    End Using
                End Using
            Next
        Catch
        End Try
        Return found
    End Function

    ''' <summary>
    ''' Inspects a backup without restoring it. It selects the full-database backup set, rejects a
    ''' newer server version, reads and checks the file list, then runs VERIFYONLY. Every failure
    ''' throws, and RestoreCore calls this before changing anything.
    ''' </summary>
    Public Shared Function Preview(ByVal connectionString As String, ByVal path As String) As VelratoBackupPreview
        Using c = New SqlClient.SqlConnection(MasterConnection(connectionString))
            c.Open()
            Dim header = Query(c, "RESTORE HEADERONLY FROM DISK=@p", "@p", path)

            Dim db As DataRow = Nothing
            ' When several sets have BackupType 1, the last row wins. Its Position chooses the set
            ' for FILELISTONLY, VERIFYONLY and the restore.
            For Each r As DataRow In header.Rows
                If Convert.ToInt32(r("BackupType")) = 1 Then db = r
            Next
            If db Is Nothing Then Throw New IO.InvalidDataException("لا يحتوي الملف نسخة كاملة لقاعدة البيانات (قد يكون نسخة سجل أو نسخة جزئية).")

            Dim position As Integer = Convert.ToInt32(db("Position"))
            Dim serverMajor As Integer = Convert.ToInt32(Query(c, "SELECT SERVERPROPERTY('ProductMajorVersion') AS V").Rows(0)(0))
            Dim backupMajor As Integer = Convert.ToInt32(db("SoftwareVersionMajor"))
            ' Runs before FILELISTONLY. A backup major of 16 on a server major of 15 throws the
            ' version exception, which carries the list of suitable local instances.
            If backupMajor > serverMajor Then Throw NewerBackupFailure(backupMajor, serverMajor)
            Dim files = Query(c, "RESTORE FILELISTONLY FROM DISK=@p WITH FILE=" & position, "@p", path)
            ' Only D and L file types are accepted, and an empty file list is rejected too. The
            ' restore later builds one MOVE clause per listed file.
            If files.Rows.Count = 0 OrElse files.AsEnumerable().Any(Function(r) Not {"D", "L"}.Contains(Convert.ToString(r("Type")))) Then Throw New IO.InvalidDataException("تحتوي النسخة نوع ملفات غير مدعوم في هذا المعالج.")
            Dim hasChecksums As Boolean = Convert.ToBoolean(db("HasBackupChecksums"))
            ' CHECKSUM is requested only when the header reports that the backup carries
            ' checksums. The integer position is concatenated into the statement text.
            Execute(c, "RESTORE VERIFYONLY FROM DISK=@p WITH FILE=" & position & If(hasChecksums, ",CHECKSUM", ""), "@p", path)

            Return New VelratoBackupPreview With {.OriginalDatabase = Convert.ToString(db("DatabaseName")), .Finished = Convert.ToDateTime(db("BackupFinishDate")), .SqlMajor = backupMajor, .Files = files, .HasChecksums = hasChecksums, .Position = position}
        End Using
    End Function

    ''' <summary>
    ''' DB_ID returns NULL for an unknown name, which yields False.
    ''' </summary>
    Public Shared Function DatabaseExists(ByVal connectionString As String, ByVal name As String) As Boolean
        Using c = New SqlClient.SqlConnection(MasterConnection(connectionString))
            c.Open()
            Return Not Convert.IsDBNull(Query(c, "SELECT DB_ID(@d)", "@d", name).Rows(0)(0))
        End Using
    End Function

    ''' <summary>
    ''' Takes the target from the connection's initial catalog. A blank name, a system database or
    ''' the registry database is rejected, so in-place restore only targets the opened business
    ''' database.
    ''' </summary>
    Public Shared Function CurrentDatabase(ByVal connectionString As String, ByVal registry As String) As String
        Dim target = New SqlClient.SqlConnectionStringBuilder(connectionString).InitialCatalog
        If String.IsNullOrWhiteSpace(target) OrElse
           {"master", "model", "msdb", "tempdb", registry}.Contains(target, StringComparer.OrdinalIgnoreCase) Then
            Throw New InvalidOperationException("افتح النشاط المطلوب قبل استعادة النسخة.")
        End If
        Return target
    End Function

    ''' <summary>
    ''' Passes Nothing as the authorization, so every null-conditional AssertAuthorized call in the
    ''' core path is skipped.
    ''' </summary>
    Public Shared Sub RestoreCurrent(ByVal connectionString As String, ByVal path As String, ByVal registry As String)
        RestoreCurrentCore(connectionString, path, registry, Nothing)
    End Sub

    ''' <summary>
    ''' Rejects a missing authorization up front, so each later AssertAuthorized call actually runs.
    ''' </summary>
    Friend Shared Sub RestoreCurrent(ByVal connectionString As String, ByVal path As String, ByVal registry As String, ByVal authorization As SilaLocalRestoreAuthorization)
        If authorization Is Nothing Then
            Throw New UnauthorizedAccessException("لم يكتمل تأكيد المستخدم الحالي للاستعادة.")
        End If
        RestoreCurrentCore(connectionString, path, registry, authorization)
    End Sub

    ''' <summary>
    ''' First brings the target back online and multi-user in case an earlier failure left it
    ''' otherwise. It then checks authorization and existence, and restores the database over
    ''' itself. The target name doubles as the display name, and requireExisting is True.
    ''' </summary>
    Private Shared Sub RestoreCurrentCore(ByVal connectionString As String, ByVal path As String, ByVal registry As String, ByVal authorization As SilaLocalRestoreAuthorization)
        Dim target = CurrentDatabase(connectionString, registry)
        Call ReleaseStuckDatabase(connectionString, target)
        authorization?.AssertAuthorized(connectionString, registry)
        If Not DatabaseExists(connectionString, target) Then Throw New InvalidOperationException("قاعدة النشاط المفتوح غير موجودة؛ لم تبدأ الاستعادة.")
        RestoreCore(connectionString, path, target, target, True, registry, True, authorization)
    End Sub

    ''' <summary>
    ''' Scans the errors in order and returns the fixed message for the first number found in any
    ''' group. An unmatched or non-SQL failure returns its own Message unchanged.
    ''' </summary>
    Public Shared Function FriendlyError(ByVal failure As Exception) As String
        Dim sql = TryCast(failure, SqlClient.SqlException)
        If sql IsNot Nothing Then
            For Each e As SqlClient.SqlError In sql.Errors
                If {33111, 33112, 33104, 15581}.Contains(e.Number) Then Return "هذه النسخة مشفرة وتحتاج شهادة التشفير ومفتاحها الأصلي على محرك SQL. تواصل مع الدعم لتجهيزهما."
                If e.Number = 3201 Then Return "تعذر على SQL Server قراءة ملف النسخة. اختر ملفًا متاحًا لجهاز الخادم وصلاحيات خدمته."
                If e.Number = 4060 OrElse e.Number = 3101 OrElse e.Number = 5064 OrElse e.Number = 924 Then Return "القاعدة مشغولة باتصال آخر (جهاز آخر أو خدمة سيلا). أُعيدت القاعدة متاحة للجميع؛ أعد المحاولة، وإن تكرر فأغلق سيلا في الأجهزة الأخرى."
                If e.Number = 3257 OrElse e.Number = 1105 OrElse e.Number = 9002 Then Return "لا توجد مساحة كافية على قرص الخادم للاستعادة. وفّر مساحة ثم أعد المحاولة."
                If e.Number = 3241 OrElse e.Number = 3203 Then Return "ملف النسخة تالف أو غير مكتمل. اختر نسخة أخرى."
                If e.Number = 3169 Then Return "هذه النسخة من إصدار SQL Server أحدث من الموجود على هذا الجهاز؛ خذ النسخة من جهاز بإصدار مماثل أو أقدم، أو تواصل مع دعم سيلا لتحديث المحرك."
            Next
        End If
        Return failure.Message
    End Function

    ''' <summary>
    ''' <description>يستعيد قاعدة محمولة. يرفض قواعد النظام واسم الدليل ليبقى الدليل سليمًا.</description>
    ''' </summary>
    Public Shared Sub Restore(ByVal connectionString As String, ByVal path As String, ByVal target As String, ByVal displayName As String, ByVal replace As Boolean, ByVal registry As String, Optional ByVal requireExisting As Boolean = False)
        RestoreCore(connectionString, path, target, displayName, replace, registry, requireExisting, Nothing)
    End Sub

    ''' <summary>
    ''' The sequence is: validate names, Preview, decide between new and replace, take a safeguard
    ''' backup of an existing target, and build the MOVE clauses. It then restores with retries,
    ''' runs CHECKDB, checks the marker tables, rewrites stored names and registers a new database.
    ''' On failure it restores the safeguard or drops the new database, makes an existing target
    ''' available again, and rethrows.
    ''' </summary>
    Private Shared Sub RestoreCore(ByVal connectionString As String, ByVal path As String, ByVal target As String, ByVal displayName As String, ByVal replace As Boolean, ByVal registry As String, ByVal requireExisting As Boolean, ByVal authorization As SilaLocalRestoreAuthorization)
        ' 128 is the SQL Server identifier length limit. registry may be Nothing, and the
        ' case-insensitive Contains still works.
        If String.IsNullOrWhiteSpace(target) OrElse target.Length > 128 OrElse
           {"master", "model", "msdb", "tempdb", registry}.Contains(target, StringComparer.OrdinalIgnoreCase) Then
            Throw New IO.InvalidDataException("لا يمكن الاستعادة في قاعدة الدليل أو قواعد النظام.")
        End If
        ' displayName is validated for every call, but it is only written when a new database is
        ' registered.
        If String.IsNullOrWhiteSpace(displayName) OrElse displayName.Length > 200 Then Throw New IO.InvalidDataException("أدخل اسم النشاط.")
        Dim info = Preview(connectionString, path)
        Using c = New SqlClient.SqlConnection(MasterConnection(connectionString))
            c.Open()
            Dim exists = Not Convert.IsDBNull(Query(c, "SELECT DB_ID(@d)", "@d", target).Rows(0)(0))
            If requireExisting AndAlso Not exists Then Throw New InvalidOperationException("قاعدة النشاط المفتوح غير موجودة؛ لم تبدأ الاستعادة.")
            ' The pattern applies only to new names: a letter first, then letters, digits or
            ' underscores, at most 120 characters. "Shop_2024" passes and "2024Shop" fails.
            If Not exists AndAlso Not Text.RegularExpressions.Regex.IsMatch(target, "^[A-Za-z][A-Za-z0-9_]{0,119}$") Then Throw New IO.InvalidDataException("اسم القاعدة الجديدة غير صالح.")
            If exists AndAlso Not replace Then Throw New IO.IOException("توجد قاعدة بهذا الاسم. اختر اسمًا جديدًا أو وافق على استبدالها.")
            ' The default data folder holds the safeguard backup. New file names are placed in the
            ' default data and log folders.
            Dim dataPath = Convert.ToString(Query(c, "SELECT SERVERPROPERTY('InstanceDefaultDataPath')").Rows(0)(0))
            Dim logPath = Convert.ToString(Query(c, "SELECT SERVERPROPERTY('InstanceDefaultLogPath')").Rows(0)(0))
            Dim safeguard As String = Nothing
            ' For an existing target this keeps its current owner's login. For a new name it reads
            ' master's owner instead. ORIGINAL_LOGIN() stands in when the owner SID has no login
            ' name. The value is reapplied with ALTER AUTHORIZATION after the restore.
            Dim restoringOwner = Convert.ToString(Query(c, "SELECT COALESCE(SUSER_SNAME(owner_sid),ORIGINAL_LOGIN()) FROM sys.databases WHERE name=@d", "@d", If(exists, target, "master")).Rows(0)(0))
            ' Authorization is checked again just before the safeguard backup writes anything, and
            ' once more before the restore batch.
            authorization?.AssertAuthorized(connectionString, registry)
            If exists Then
                ' The safeguard is a copy-only, checksummed backup under a unique name, verified
                ' in the same batch. The failure path restores it.
                safeguard = IO.Path.Combine(dataPath, "VelratoBeforeRestore_" & Guid.NewGuid().ToString("N") & ".bak")
                Execute(c, "BACKUP DATABASE " & Q(target) & " TO DISK=@p WITH COPY_ONLY,CHECKSUM; RESTORE VERIFYONLY FROM DISK=@p WITH CHECKSUM;", "@p", safeguard)
            End If

            ' moves starts with the @p/path pair and then gains @lN/@fN pairs. The whole list
            ' becomes Execute's argument array.
            Dim moves As New List(Of Object) From {"@p", path}
            Dim clauses As New List(Of String)()
            Dim token = Guid.NewGuid().ToString("N")
            Dim reuseData As New List(Of String)()
            Dim reuseLog As New List(Of String)()
            ' When replacing, the existing physical files are collected in file_id order, split
            ' into data and log lists for reuse.
            If exists Then
                For Each f As DataRow In Query(c, "SELECT type_desc,physical_name FROM sys.master_files WHERE database_id=DB_ID(@d) ORDER BY file_id", "@d", target).Rows
                    If Convert.ToString(f("type_desc")) = "LOG" Then
                        reuseLog.Add(Convert.ToString(f("physical_name")))
                    Else
                        reuseData.Add(Convert.ToString(f("physical_name")))
                    End If
                Next
            End If
            ' Backup files map by their rank within their own kind. Take a backup with rows D, D,
            ' L over a database with one data file and one log file: the first data file and the
            ' log reuse the existing paths. The second data file (i=1) gets target_<token>_1.mdf
            ' in the default data folder.
            Dim dataIndex = 0, logIndex = 0
            For i = 0 To info.Files.Rows.Count - 1
                Dim f = info.Files.Rows(i)
                Dim isLog = Convert.ToString(f("Type")) = "L"
                Dim destination As String
                If isLog AndAlso logIndex < reuseLog.Count Then
                    destination = reuseLog(logIndex)
                ElseIf Not isLog AndAlso dataIndex < reuseData.Count Then
                    destination = reuseData(dataIndex)
                Else
                    destination = IO.Path.Combine(If(isLog, logPath, dataPath), target & "_" & token & "_" & i & If(isLog, ".ldf", ".mdf"))
                End If
                If isLog Then logIndex += 1 Else dataIndex += 1
                ' Logical names and destinations travel as parameters, so only numeric indexes
                ' appear in the statement text.
                clauses.Add("MOVE @l" & i & " TO @f" & i)
                moves.AddRange({"@l" & i, Convert.ToString(f("LogicalName")), "@f" & i, destination})
            Next
            authorization?.AssertAuthorized(connectionString, registry)
            Dim created = False
            Try
                ' Builds one batch. An existing target is first taken offline with ROLLBACK
                ' IMMEDIATE. The chosen set is then restored with MOVE and RECOVERY, adding
                ' CHECKSUM when present and REPLACE only for an existing target. Finally the batch
                ' sets MULTI_USER, turns TRUSTWORTHY and DB_CHAINING off, and assigns ownership.
                Dim ownerClause As String = If(exists, "ALTER DATABASE " & Q(target) & " SET OFFLINE WITH ROLLBACK IMMEDIATE; ", "") & "RESTORE DATABASE " & Q(target) & " FROM DISK=@p WITH FILE=" & info.Position & "," & String.Join(",", clauses) & ",RECOVERY" & If(info.HasChecksums, ",CHECKSUM", "") & If(exists, ",REPLACE", "") & "; ALTER DATABASE " & Q(target) & " SET MULTI_USER WITH ROLLBACK IMMEDIATE; ALTER DATABASE " & Q(target) & " SET TRUSTWORTHY OFF; ALTER DATABASE " & Q(target) & " SET DB_CHAINING OFF; ALTER AUTHORIZATION ON DATABASE::" & Q(target) & " TO " & Q(restoringOwner) & ";"
                ' Allows at most three tries. A retry happens only for an existing target whose
                ' error IsBusyFailure accepts. Each retry ends other sessions, then waits 500 ms
                ' and 1000 ms. The third failure or any other error reaches the outer Catch.
                For boundedAttempt = 1 To 3
                    Try
                        Execute(c, ownerClause, moves.ToArray())
                        Exit For
                    Catch busy As SqlClient.SqlException When exists AndAlso boundedAttempt < 3 AndAlso IsBusyFailure(busy)
                        Trace.WriteLine("VELRATO_RESTORE_BUSY_RETRY " & boundedAttempt & " " & SqlNumbers(busy))
                        EndOtherSessions(c, target)
                        Threading.Thread.Sleep(500 * boundedAttempt)
                    End Try
                Next
                ' Set only after the batch succeeds on a new name, so the cleanup drop never
                ' removes a database this call did not create.
                created = Not exists
                ' CHECKDB errors raise a SqlException, which sends control into the rollback path.
                Execute(c, "DBCC CHECKDB(" & Q(target) & ") WITH NO_INFOMSGS,ALL_ERRORMSGS")
                ' Clears every pool so no pooled connection opened before the restore is reused
                ' against the new database.
                SqlClient.SqlConnection.ClearAllPools()
                Dim db = New SqlClient.SqlConnectionStringBuilder(connectionString) With {.InitialCatalog = target, .Pooling = False}
                Using owned = New SqlClient.SqlConnection(db.ConnectionString)
                    ' The new catalog is opened with pooling off, retrying while the restored
                    ' database begins accepting connections.
                    OpenWithRetry(owned)
                    ' Throws unless both marker tables exist, so a backup of any other database
                    ' fails here and goes through the rollback path.
                    Execute(owned, "IF OBJECT_ID(N'dbo.TblUser',N'U') IS NULL OR OBJECT_ID(N'dbo.TblInfo',N'U') IS NULL THROW 51000,'Not a Velrato database',1;")
                    ' Impersonates the dbo user and keeps the cookie. REVERT needs that cookie,
                    ' and the Finally below returns the connection to its own context even if the
                    ' update fails.
                    Dim origin = CType(Query(owned, "DECLARE @cookie varbinary(100); EXECUTE AS USER=N'dbo' WITH COOKIE INTO @cookie; SELECT @cookie;").Rows(0)(0), Byte())
                    Try
                        ' Rewrites stored references from the backup's original name to the target
                        ' name. Each table is updated only if its column exists, and sp_executesql
                        ' keeps the UPDATE from compiling when the column is absent. Restoring a
                        ' backup of Shop2023 as Shop2024 changes rows holding Shop2023.
                        Execute(owned, "IF COL_LENGTH(N'dbo.TblFinancialStatementPeriod',N'SourceDatabaseName') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo.TblFinancialStatementPeriod SET SourceDatabaseName=@new WHERE SourceDatabaseName=@old',N'@old nvarchar(128),@new nvarchar(128)',@old=@source,@new=@destination; IF COL_LENGTH(N'dbo.TblFiscalYearRollover',N'ArchiveDatabaseName') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo.TblFiscalYearRollover SET ArchiveDatabaseName=@new WHERE ArchiveDatabaseName=@old',N'@old nvarchar(128),@new nvarchar(128)',@old=@source,@new=@destination;", "@source", info.OriginalDatabase, "@destination", target)
                    Finally
                        ' The cookie bytes become a hex literal, because BitConverter produces
                        ' "AB-CD" and the dashes are removed to give 0xABCD.
                        Execute(owned, "DECLARE @cookie varbinary(100)=0x" & BitConverter.ToString(origin).Replace("-", "") & "; REVERT WITH COOKIE=@cookie;")
                    End Try
                End Using
                ' Runs only for a new database with a registry name. USE switches c into the
                ' registry database, which is why the cleanup batches start with USE master. Each
                ' INSERT is guarded by NOT EXISTS, so a repeated call adds no duplicate rows.
                If Not exists AndAlso Not String.IsNullOrWhiteSpace(registry) Then Execute(c, "USE " & Q(registry) & "; IF NOT EXISTS(SELECT 1 FROM dbo.COMPANY WHERE databasename=@db) INSERT dbo.COMPANY(databasename,COMPANY,BusinessId,BusinessAssociationId,GroupedRequired) VALUES(@db,@name,NEWID(),NEWID(),0); IF OBJECT_ID(N'dbo.TblCompanyFinancialYearRegistry',N'U') IS NOT NULL AND NOT EXISTS(SELECT 1 FROM dbo.TblCompanyFinancialYearRegistry WHERE DatabaseName=@db) INSERT dbo.TblCompanyFinancialYearRegistry(DatabaseName,DisplayName,StateCode,ActiveDatabaseName) VALUES(@db,@name,1,@db);", "@db", target, "@name", displayName)
            Catch ex As Exception
                ' Traces the error numbers, or "-" for a non-SQL exception, together with the
                ' exception type name.
                Trace.WriteLine("VELRATO_RESTORE_FAILED " & SqlNumbers(TryCast(ex, SqlClient.SqlException)) & " " & ex.GetType().Name)
                SqlClient.SqlConnection.ClearAllPools()
                ' Restores the safeguard over the target. Errors here are swallowed so the
                ' original exception is the one rethrown.
                If exists AndAlso safeguard IsNot Nothing Then
                    Try
                        Execute(c, "USE master; ALTER DATABASE " & Q(target) & " SET OFFLINE WITH ROLLBACK IMMEDIATE; RESTORE DATABASE " & Q(target) & " FROM DISK=@p WITH REPLACE,RECOVERY,CHECKSUM; ALTER DATABASE " & Q(target) & " SET MULTI_USER WITH ROLLBACK IMMEDIATE;", "@p", safeguard)
                    Catch
                    End Try
                End If
                ' A database newly created by this restore is dropped so the name stays free.
                If created Then
                    Try
                        ' SINGLE_USER with ROLLBACK IMMEDIATE ends other sessions so that DROP can
                        ' proceed. The DB_ID check lets the batch do nothing when the database is
                        ' already gone.
                        Execute(c, "USE master; IF DB_ID(@d) IS NOT NULL BEGIN ALTER DATABASE " & Q(target) & " SET SINGLE_USER WITH ROLLBACK IMMEDIATE; DROP DATABASE " & Q(target) & "; END", "@d", target)
                    Catch
                    End Try
                End If
                ' Whatever the safeguard restore did, an existing target is brought online and
                ' back to multi-user access before the error propagates.
                If exists Then EnsureOnlineForEveryone(c, target)
                ' A bare Throw rethrows the original exception with its stack trace.
                Throw
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Returns True when any error in the exception carries one of these numbers. The result only
    ''' decides whether RestoreCore retries.
    ''' </summary>
    Private Shared Function IsBusyFailure(ByVal failure As SqlClient.SqlException) As Boolean
        For Each e As SqlClient.SqlError In failure.Errors
            If {3101, 5061, 5064, 924, 1205}.Contains(e.Number) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Joins the error numbers with commas in Errors order for trace lines, and returns "-" for
    ''' Nothing.
    ''' </summary>
    Private Shared Function SqlNumbers(ByVal failure As SqlClient.SqlException) As String
        If failure Is Nothing Then Return "-"
        Return String.Join(",", failure.Errors.Cast(Of SqlClient.SqlError)().Select(Function(e) e.Number.ToString(Globalization.CultureInfo.InvariantCulture)))
    End Function

    Private Shared Sub EndOtherSessions(ByVal c As SqlClient.SqlConnection, ByVal target As String)
        Try
            Execute(c, "DECLARE @k nvarchar(max)=N''; SELECT @k+=N'KILL '+CONVERT(nvarchar(10),session_id)+N';' FROM sys.dm_exec_sessions WHERE database_id=DB_ID(@d) AND session_id<>@@SPID; EXEC(@k);", "@d", target)
        Catch ex As SqlClient.SqlException
            Trace.WriteLine("VELRATO_RESTORE_KILL " & ex.Number)
        End Try
    End Sub

    ''' <summary>
    ''' Tries up to ten opens 500 ms apart. The When filter stops catching on the tenth attempt, so
    ''' that failure propagates.
    ''' </summary>
    Private Shared Sub OpenWithRetry(ByVal db As SqlClient.SqlConnection)
        For attempt = 1 To 10
            Try
                db.Open()
                Exit For
            Catch ex As SqlClient.SqlException When attempt < 10
                Trace.WriteLine("VELRATO_RESTORE_OPEN_RETRY " & attempt & " " & ex.Number)
                Threading.Thread.Sleep(500)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Makes up to five passes. Each pass reads the state and access mode, stops if the row is
    ''' missing or the database is already online and multi-user, and otherwise sets ONLINE and/or
    ''' ends sessions and sets MULTI_USER. SQL errors are traced and followed by a 300 ms wait.
    ''' After five passes it returns without raising, whatever the state.
    ''' </summary>
    Private Shared Sub EnsureOnlineForEveryone(ByVal c As SqlClient.SqlConnection, ByVal target As String)
        For recoveryAttempt = 1 To 5
            Try
                Dim f = Query(c, "SELECT state_desc,user_access_desc FROM sys.databases WHERE name=@d", "@d", target)
                If f.Rows.Count = 0 Then Exit For
                Dim offline = Convert.ToString(f.Rows(0)("state_desc")) = "OFFLINE"
                ' Any access mode other than MULTI_USER counts, including restricted access.
                Dim singleUser = Convert.ToString(f.Rows(0)("user_access_desc")) <> "MULTI_USER"
                If Not offline AndAlso Not singleUser Then Exit For
                If offline Then Execute(c, "ALTER DATABASE " & Q(target) & " SET ONLINE")
                If singleUser Then Execute(c, "DECLARE @k nvarchar(max)=N''; SELECT @k+=N'KILL '+CONVERT(nvarchar(10),session_id)+N';' FROM sys.dm_exec_sessions WHERE database_id=DB_ID(@d) AND session_id<>@@SPID; EXEC(@k); ALTER DATABASE " & Q(target) & " SET MULTI_USER WITH ROLLBACK IMMEDIATE;", "@d", target)
            Catch ex As SqlClient.SqlException
                Trace.WriteLine("VELRATO_RESTORE_ONLINE_RECOVERY " & ex.Number)
                Threading.Thread.Sleep(300)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Opens its own master connection, so RestoreCurrentCore can undo a state left by an earlier
    ''' failed attempt before it checks anything else.
    ''' </summary>
    Friend Shared Sub ReleaseStuckDatabase(ByVal connectionString As String, ByVal target As String)
        Using c As New SqlClient.SqlConnection(MasterConnection(connectionString))
            c.Open()
            EnsureOnlineForEveryone(c, target)
        End Using
    End Sub

End Class
