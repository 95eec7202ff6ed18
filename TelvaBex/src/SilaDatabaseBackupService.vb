' Backs up the company database named in a connection string and reports the outcome as a result
' object instead of throwing. BackupTo opens a master connection and uses ReadLocation to learn
' whether SQL Server runs on this machine. A local server writes into a per-call staging folder
' and the file is then copied out (BackupThroughStaging). A remote server writes straight to a
' server-side path made unique by UniqueServerDestination (BackupOnRemoteServer), retrying in the
' server's default folder on error 3201. Every backup is checked with RESTORE VERIFYONLY, and
' FriendlyError maps failures to user messages.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Text.RegularExpressions

''' <summary>
''' Writes and verifies a company backup. On a local server the backup is written
''' to a protected staging folder and copied to the requested path; on a remote
''' server it is written directly to a path on that server.
''' </summary>
Public NotInheritable Class SilaDatabaseBackupService
    ''' <summary>
    ''' Base success message; DescribeDestination appends the server machine and path for remote
    ''' backups.
    ''' </summary>
    Public Const SuccessText As String = "تمت عملية النسخ الإحتياطي بنجاح"

    ''' <summary>
    ''' Private constructor, since the class exposes only shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' This opens its own connection built by VelratoPortableRestoreService.MasterConnection and
    ''' closes it before returning.
    ''' </summary>
    Public Shared Function ReadLocation(connectionString As String) As SilaDatabaseBackupLocation
        ' MasterConnection is given the company connection string, and the Using block closes the
        ' connection even when a query throws.
        Using connection As New System.Data.SqlClient.SqlConnection(VelratoPortableRestoreService.MasterConnection(connectionString))
            connection.Open()
            Return ReadLocation(connection)
        End Using
    End Function

    ''' <summary>
    ''' IsLocal compares the server's physical NetBIOS name with this process's machine name,
    ''' ignoring case. A NULL property converts to an empty string, which never equals MachineName,
    ''' so IsLocal is then False. DefaultFolder is read on the same open connection.
    ''' </summary>
    Private Shared Function ReadLocation(connection As System.Data.SqlClient.SqlConnection) As SilaDatabaseBackupLocation
        Dim machine As String = System.Convert.ToString(Scalar(connection, "SELECT SERVERPROPERTY('ComputerNamePhysicalNetBIOS')", Nothing))
        Return New SilaDatabaseBackupLocation With {
            .ServerMachine = machine,
            .IsLocal = String.Equals(machine, Environment.MachineName, StringComparison.OrdinalIgnoreCase),
            .DefaultFolder = ReadDefaultBackupFolder(connection)
        }
    End Function

    ''' <summary>Chooses the configured default backup folder, falling back to the folder of an existing data file.</summary>
    Public Shared Function ChooseDefaultBackupFolder(propertyFolder As String, registryFolder As String,
                                                     existingDataFile As String) As String
        ' Priority is server property, then registry value, then the folder of a data file; the
        ' first two are returned trimmed.
        If Not String.IsNullOrWhiteSpace(propertyFolder) Then Return propertyFolder.Trim()
        If Not String.IsNullOrWhiteSpace(registryFolder) Then Return registryFolder.Trim()

        ' The fallback keeps the path up to and including its last '\' or '/'. For example,
        ' 'C:\SQL\DATA\master.mdf' gives 'C:\SQL\DATA\'. A null, blank or separator-free value
        ' gives an empty string.
        Dim dataFile As String = If(existingDataFile, "").Trim()
        Dim split As Integer = Math.Max(dataFile.LastIndexOf("\"c), dataFile.LastIndexOf("/"c))
        Return If(split < 0, "", dataFile.Substring(0, split + 1))
    End Function

    Private Shared Function ReadDefaultBackupFolder(connection As System.Data.SqlClient.SqlConnection) As String
        ' A NULL from SERVERPROPERTY becomes an empty string through Convert.ToString, so the
        ' blank check also covers servers that report nothing here.
        Dim propertyFolder As String = System.Convert.ToString(Scalar(connection, "SELECT SERVERPROPERTY('InstanceDefaultBackupPath')", Nothing))
        If Not String.IsNullOrWhiteSpace(propertyFolder) Then Return propertyFolder.Trim()

        Dim registryFolder As String = ""
        Try
            ' Reads BackupDirectory from the instance's registry hive. A SqlException here, such
            ' as missing permission for xp_instance_regread, is swallowed and leaves the value
            ' empty so the next fallback runs.
            registryFolder = System.Convert.ToString(Scalar(connection,
                "DECLARE @folder nvarchar(4000); EXEC master.dbo.xp_instance_regread N'HKEY_LOCAL_MACHINE',N'Software\Microsoft\MSSQLServer\MSSQLServer',N'BackupDirectory',@folder OUTPUT,N'no_output'; SELECT @folder;", Nothing))
        Catch ex As SqlException
        End Try
        If Not String.IsNullOrWhiteSpace(registryFolder) Then Return registryFolder.Trim()

        Dim existingDataFile As String = ""
        Try
            ' database_id 1 is master and type 0 selects data (rows) files; ordering by file_id
            ' gives one stable path whose folder becomes the last-resort default.
            existingDataFile = System.Convert.ToString(Scalar(connection, "SELECT TOP(1) physical_name FROM sys.master_files WHERE database_id=1 AND type=0 ORDER BY file_id", Nothing))
        Catch ex As SqlException
        End Try
        ' Both earlier values are blank by now, so only the data-file fallback applies. The result
        ' can be an empty string, which ResolveBackupFolder and BackupOnRemoteServer treat as no
        ' default.
        Return ChooseDefaultBackupFolder(propertyFolder, registryFolder, existingDataFile)
    End Function

    Public Shared Function DescribeDestination(result As SilaDatabaseBackupResult) As String
        ' A local backup needs only the plain text. A remote one also names the server machine and
        ' the server-side path, which may be the fallback path chosen by BackupOnRemoteServer.
        If Not result.IsServerPath Then Return SuccessText
        Return SuccessText & " على جهاز الخادم «" & result.ServerMachine & "» في: " & result.Path
    End Function

    ''' <summary>
    ''' Accepts only absolute forms: a path starting with two backslashes, one starting with '/', or
    ''' a drive letter followed by '\' or '/'. For example, 'D:\B\x.bak' passes, while 'x.bak' or
    ''' 'D:x.bak' throws ArgumentException with a user message.
    ''' </summary>
    Public Shared Function NormalizeServerDestination(destination As String) As String
        Dim value As String = If(destination, "").Trim()
        If value.StartsWith("\\", StringComparison.Ordinal) OrElse value.StartsWith("/", StringComparison.Ordinal) _
           OrElse Regex.IsMatch(value, "^[A-Za-z]:[\\/]") Then Return value
        Throw New ArgumentException("أدخل المسار الكامل للملف على جهاز الخادم أو مسار مشاركة شبكي.")
    End Function

    Public Shared Function CombineServerPath(folder As String, fileName As String) As String
        If String.IsNullOrWhiteSpace(folder) Then Return ""
        ' The separator follows the folder's style: a folder starting with '/' gets '/', anything
        ' else '\'. Trailing separators are trimmed first, so 'D:\Backups\' with 'x.bak' gives
        ' 'D:\Backups\x.bak'. A blank folder yields an empty string rather than a bare file name.
        Dim separator As String = If(folder.StartsWith("/", StringComparison.Ordinal), "/", "\")
        Return folder.TrimEnd("\"c, "/"c) & separator & fileName
    End Function

    ''' <summary>Resolves the shared BakUps folder; without sharing, a local app keeps a local folder and a remote server uses its own default.</summary>
    Public Shared Function ResolveBackupFolder(location As SilaDatabaseBackupLocation, applicationFolder As String,
                                               sharingFolder As String) As String
        Dim dataFolder As String = If(sharingFolder, "").Trim().TrimEnd("\"c, "/"c)
        If dataFolder <> "" Then
            ' A sharing folder ending in DATA is replaced by its parent. For example,
            ' '\\srv\share\DATA\' trims to '\\srv\share\DATA', drops five characters to
            ' '\\srv\share' and returns '\\srv\share\BakUps'.
            If dataFolder.EndsWith("\DATA", StringComparison.OrdinalIgnoreCase) _
               OrElse dataFolder.EndsWith("/DATA", StringComparison.OrdinalIgnoreCase) Then
                dataFolder = dataFolder.Substring(0, dataFolder.Length - 5)
            End If
            Return CombineServerPath(dataFolder, "BakUps")
        End If
        ' Without a sharing folder, a local server writes under the application folder. A remote
        ' server cannot use that folder, so its own default is required and a blank one throws.
        If location.IsLocal Then Return Path.Combine(applicationFolder, "BakUps")
        If String.IsNullOrWhiteSpace(location.DefaultFolder) Then
            Throw New IOException("لم يحدد الخادم مجلد النسخ الاحتياطي. حدد مسار مشاركة أو اختر مساراً على الخادم من النسخ اليدوي.")
        End If
        Return location.DefaultFolder
    End Function

    Public Shared Function UniqueServerDestination(destination As String) As String
        ' After normalizing, a separator always exists: split is 0 or more for '\\' and '/' forms,
        ' and at least 2 for drive forms.
        Dim value As String = NormalizeServerDestination(destination)
        Dim split As Integer = Math.Max(value.LastIndexOf("\"c), value.LastIndexOf("/"c))
        Dim name As String = value.Substring(split + 1)
        If String.IsNullOrWhiteSpace(name) Then Throw New ArgumentException("أدخل اسم ملف النسخة بعد المجلد.")
        ' The file name loses its extension and gets '_' plus a 32-hex-digit GUID and '.bak', so
        ' 'D:\B\sales.zip' becomes 'D:\B\sales_<guid>.bak'. A name whose only dot is its first
        ' character, such as '.bak', keeps that dot in the stem.
        Dim stem As String = If(name.LastIndexOf("."c) > 0, name.Substring(0, name.LastIndexOf("."c)), name)
        Return value.Substring(0, split + 1) & stem & "_" & Guid.NewGuid().ToString("N") & ".bak"
    End Function

    Public Shared Function ConnectionFor(server As String, port As String, database As String,
                                         userId As String, password As String, useSqlLogin As Boolean) As String
        Dim builder As New SqlConnectionStringBuilder With {
            .DataSource = If(String.IsNullOrWhiteSpace(port), server, server & "," & port.Trim()),
            .InitialCatalog = database,
            .Pooling = False,
            .ConnectTimeout = 30
        }
        ' A port makes the data source 'server,port' and forces SQL login with the given user and
        ' password even when useSqlLogin is False. Otherwise useSqlLogin chooses between SQL login
        ' and integrated security. Pooling is off, so disposing a connection closes it at the
        ' server.
        If useSqlLogin OrElse Not String.IsNullOrWhiteSpace(port) Then
            builder.UserID = userId
            builder.Password = password
        Else
            builder.IntegratedSecurity = True
        End If
        Return builder.ConnectionString
    End Function

    Public Shared Function BackupTo(connectionString As String, destination As String) As SilaDatabaseBackupResult
        ' Path starts as the requested destination so a failed result still reports it. Every
        ' exception, including the argument checks below, becomes Success False with a
        ' FriendlyError message.
        Dim result As New SilaDatabaseBackupResult With {.Path = destination}
        Try
            If String.IsNullOrWhiteSpace(destination) Then Throw New ArgumentException("اختر مكان ملف النسخة.")
            ' The company database is the InitialCatalog of the given string. The backup runs on a
            ' master connection, so the name is bracket-quoted by Q inside the BACKUP statement.
            Dim database As String = New SqlConnectionStringBuilder(connectionString).InitialCatalog
            If String.IsNullOrWhiteSpace(database) Then Throw New InvalidOperationException("افتح الشركة المطلوبة قبل النسخ.")

            Using connection As New System.Data.SqlClient.SqlConnection(VelratoPortableRestoreService.MasterConnection(connectionString))
                connection.Open()
                Dim location As SilaDatabaseBackupLocation = ReadLocation(connection)
                result.ServerMachine = location.ServerMachine
                result.IsServerPath = Not location.IsLocal
                If location.IsLocal Then
                    ' The local destination is made absolute and its folder is created first,
                    ' because the final File.Copy does not create folders.
                    Dim local As String = Path.GetFullPath(destination)
                    Dim localFolder As String = Path.GetDirectoryName(local)
                    If Not String.IsNullOrEmpty(localFolder) Then Directory.CreateDirectory(localFolder)
                    BackupThroughStaging(connection, database, local)
                    result.Path = local
                Else
                    ' Remote destinations get a unique file name first. The returned path may
                    ' differ again if the server's default folder was used.
                    result.Path = BackupOnRemoteServer(connection, database, UniqueServerDestination(destination))
                End If
            End Using

            result.Success = True
            result.Message = DescribeDestination(result)
            ' Runs only after a successful backup, on the company connection string, so DB_ID()
            ' refers to the company database. Its errors are swallowed inside it and cannot turn
            ' success into failure.
            TrimOversizedLog(connectionString)
        Catch failure As Exception
            result.Success = False
            result.Message = FriendlyError(failure)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Shrinks the transaction log of a database in simple recovery when the log
    ''' is larger than 4 GB and less than 10% of it is used. Failures are ignored.
    ''' </summary>
    Friend Shared Sub TrimOversizedLog(connectionString As String)
        Try
            Using connection As New System.Data.SqlClient.SqlConnection(connectionString)
                connection.Open()
                ' recovery_model 3 is simple recovery, and sizes are in 8 KB pages, so dividing by
                ' 128 gives MB. Example: a 640000-page log is 5000 MB, above 4096. With 400 MB
                ' used, 400*10=4000 is under 5000, so after CHECKPOINT the largest log file is
                ' shrunk toward 1024 MB.
                Using command As New System.Data.SqlClient.SqlCommand("IF EXISTS(SELECT 1 FROM sys.databases WHERE database_id=DB_ID() AND recovery_model=3) BEGIN DECLARE @name sysname,@sizeMb bigint,@usedMb bigint; SELECT TOP(1) @name=f.name,@sizeMb=CONVERT(bigint,f.size)/128,@usedMb=CONVERT(bigint,FILEPROPERTY(f.name,'SpaceUsed'))/128 FROM sys.database_files f WHERE f.type=1 ORDER BY f.size DESC; IF @name IS NOT NULL AND @sizeMb>4096 AND @usedMb*10<@sizeMb BEGIN CHECKPOINT; DBCC SHRINKFILE(@name,1024) WITH NO_INFOMSGS; END END", connection)
                    ' Shrinking can be slow, so this gets 300 seconds.
                    command.CommandTimeout = 300
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

    Private Shared Sub BackupThroughStaging(connection As System.Data.SqlClient.SqlConnection, database As String, destination As String)
        ' Reads the service account of the SQL Server process behind this connection. When no row
        ' or NULL comes back, no access rule is added for it below.
        Dim sqlService As String = System.Convert.ToString(Scalar(connection, "SELECT service_account FROM sys.dm_server_services WHERE process_id=CONVERT(int,SERVERPROPERTY('ProcessID'))", Nothing))
        Dim root As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                          "TelvaBex", "BackupStaging")
        ' Each call gets its own GUID-named subfolder under the per-user root, so concurrent
        ' backups do not collide and the whole subfolder can be deleted afterwards.
        Dim folder As String = Path.Combine(root, Guid.NewGuid().ToString("N"))
        Dim finalPath As String = Path.Combine(folder, "backup.bak")
        Directory.CreateDirectory(root)
        ' The root must be a real directory, not a reparse point such as a junction or symbolic
        ' link, so the staging folder stays inside the per-user location.
        If (File.GetAttributes(root) And FileAttributes.ReparsePoint) <> 0 Then Throw New IOException("مجلد تجهيز النسخ غير صالح.")
        Directory.CreateDirectory(folder)
        Try
            Dim security As New DirectorySecurity()
            ' Inherited rules are dropped and not copied, so only the rules added below apply. The
            ' current user and LocalSystem get full control, and the SQL service account gets
            ' Modify so the server process can write the backup file here.
            security.SetAccessRuleProtection(True, False)
            Dim inherit As InheritanceFlags = InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit
            security.AddAccessRule(New FileSystemAccessRule(WindowsIdentity.GetCurrent().User, FileSystemRights.FullControl, inherit, PropagationFlags.None, AccessControlType.Allow))
            security.AddAccessRule(New FileSystemAccessRule(New SecurityIdentifier(WellKnownSidType.LocalSystemSid, Nothing), FileSystemRights.FullControl, inherit, PropagationFlags.None, AccessControlType.Allow))
            If Not String.IsNullOrWhiteSpace(sqlService) Then
                security.AddAccessRule(New FileSystemAccessRule(sqlService, FileSystemRights.Modify, inherit, PropagationFlags.None, AccessControlType.Allow))
            End If
            Directory.SetAccessControl(folder, security)
            ' COPY_ONLY leaves the database's regular backup sequence unaffected, and INIT
            ' overwrites any backup sets in the new file. The CHECKSUM written here is checked
            ' again by RESTORE VERIFYONLY in the same batch, against the same @p path.
            Execute(connection, "BACKUP DATABASE " & Q(database) & " TO DISK=@p WITH COPY_ONLY,INIT,CHECKSUM; " &
                    "RESTORE VERIFYONLY FROM DISK=@p WITH CHECKSUM;", finalPath)
            ' Overwrite is False, so an existing destination file raises IOException, which
            ' FriendlyError reports, instead of being replaced.
            File.Copy(finalPath, destination, False)
        Finally
            Try
                ' Runs whether or not the backup succeeded. A cleanup failure is only traced and
                ' never replaces the original outcome or exception.
                Directory.Delete(folder, True)
            Catch
                System.Diagnostics.Trace.WriteLine("SILA_BACKUP_STAGING_CLEANUP_PENDING")
            End Try
        End Try
    End Sub

    Private Shared Function BackupOnRemoteServer(connection As System.Data.SqlClient.SqlConnection, database As String, destination As String) As String
        Try
            ' NOINIT appends rather than overwrites, but the destination already carries a fresh
            ' GUID name.
            Execute(connection, "BACKUP DATABASE " & Q(database) & " TO DISK=@p WITH COPY_ONLY,NOINIT,CHECKSUM; " &
                    "RESTORE VERIFYONLY FROM DISK=@p WITH CHECKSUM;", destination)
            Return destination
        Catch failure As SqlException
            Dim explicitPath As Boolean = False
            For Each item As SqlError In failure.Errors
                ' The fallback is tried only when some error in the batch has number 3201, which
                ' SQL Server raises when it cannot open the backup device. Any other SqlException
                ' is rethrown unchanged.
                If item.Number = 3201 Then explicitPath = True
            Next
            If Not explicitPath Then Throw
            ' The default folder is re-read on the same connection. If it is blank, Throw rethrows
            ' the original exception with its stack.
            Dim defaultFolder As String = ReadDefaultBackupFolder(connection)
            If String.IsNullOrWhiteSpace(defaultFolder) Then Throw
            ' Only the file name carries over, and UniqueServerDestination adds a second GUID. For
            ' example, 'sales_<guid>.bak' becomes '<default>\sales_<guid>_<new guid>.bak'. A
            ' failure of this second attempt propagates to BackupTo.
            Dim fallback As String = UniqueServerDestination(CombineServerPath(defaultFolder, Path.GetFileName(destination)))
            Execute(connection, "BACKUP DATABASE " & Q(database) & " TO DISK=@p WITH COPY_ONLY,NOINIT,CHECKSUM; " &
                    "RESTORE VERIFYONLY FROM DISK=@p WITH CHECKSUM;", fallback)
            Return fallback
        End Try
    End Function

    Public Shared Function FriendlyError(failure As Exception) As String
        Dim sql As SqlException = TryCast(failure, SqlException)
        If sql IsNot Nothing Then
            ' Each SqlError is checked in turn and the first matching rule wins. Text containing
            ' 'error 112', or number 3202 mentioning space, means disk full. 'error 5(' or 'Access
            ' is denied' means a folder-permission problem. Numbers 4060 and 18456 mean a
            ' connection problem.
            For Each item As SqlError In sql.Errors
                Dim text As String = If(item.Message, "")
                If text.IndexOf("error 112", StringComparison.OrdinalIgnoreCase) >= 0 _
                   OrElse (item.Number = 3202 AndAlso text.IndexOf("space", StringComparison.OrdinalIgnoreCase) >= 0) Then
                    Return "لا توجد مساحة كافية على القرص لحفظ النسخة. وفّر مساحة أو اختر قرصًا آخر."
                End If
                If text.IndexOf("error 5(", StringComparison.OrdinalIgnoreCase) >= 0 _
                   OrElse text.IndexOf("Access is denied", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    Return "لا يسمح Windows لخدمة SQL بالكتابة في هذا المجلد. اختر مجلدًا آخر."
                End If
                If item.Number = 4060 OrElse item.Number = 18456 Then
                    Return "تعذر الاتصال بقاعدة الشركة. تحقق من تشغيل SQL Server ثم أعد المحاولة."
                End If
            Next
        End If
        ' UnauthorizedAccessException is tested before IOException. Any other exception returns
        ' its own message, including the ArgumentException and InvalidOperationException from
        ' BackupTo, which already carry user text.
        If TypeOf failure Is UnauthorizedAccessException Then Return "لا يمكن الحفظ في هذا المجلد. اختر مجلدًا آخر."
        If TypeOf failure Is IOException Then Return "تعذر حفظ ملف النسخة: " & failure.Message
        Return failure.Message
    End Function

    Private Shared Function Q(value As String) As String
        ' Doubles every ']' and wraps the result in brackets, e.g. 'a]b' becomes '[a]]b]', so a
        ' ']' inside a database name stays part of the name.
        Return "[" & value.Replace("]", "]]") & "]"
    End Function

    Private Shared Function Scalar(connection As System.Data.SqlClient.SqlConnection, sql As String, path As String) As Object
        Using command As New SqlCommand(sql, connection)
            command.CommandTimeout = 120
            ' A Nothing path adds no parameter, which is how the property and catalog queries
            ' above run; 120 seconds bounds those short queries.
            If path IsNot Nothing Then command.Parameters.Add("@p", SqlDbType.NVarChar, 1024).Value = path
            Return command.ExecuteScalar()
        End Using
    End Function

    Private Shared Sub Execute(connection As System.Data.SqlClient.SqlConnection, sql As String, path As String)
        Using command As New SqlCommand(sql, connection)
            ' A timeout of 0 means no limit, since backup plus verify of a large database can
            ' outlast any fixed timeout. The path always travels as parameter @p, never inside the
            ' SQL text.
            command.CommandTimeout = 0
            command.Parameters.Add("@p", SqlDbType.NVarChar, 1024).Value = path
            command.ExecuteNonQuery()
        End Using
    End Sub
End Class
