''' <summary>
''' خدمة مركزية لتجهيز مكان النسخ الاحتياطي وإنشاء نسخة قاعدة بيانات
''' حتى تستفيد جميع أزرار النسخ الاحتياطي في البرنامج من نفس المسار
''' </summary>
Public Module VelratoBackupFolderService

    ''' <summary>
    ''' 1048576000 bytes is 1000 × 1048576, so a local drive with less than 1000 MiB free makes both
    ''' path builders refuse to produce a backup file.
    ''' </summary>
    Private Const MinimumBackupFreeBytes As Long = 1048576000
    Private Const BackupSuccessMessage As String = "تمت عملية النسخ الإحتياطي بنجاح"

    ''' <summary>
    ''' Returns True when the cloud runtime is online, whatever the stored setting is; otherwise the
    ''' StopAutoBackup value on ProgDr decides.
    ''' </summary>
    Public Function IsAutomaticBackupDisabled() As Boolean

        If SilaCloudRuntime.IsOnline Then Return True

        Try
            ' A missing settings row counts as not disabled, so automatic backup stays on until a
            ' row says otherwise.
            If ProgDr Is Nothing Then Return False

            ' A settings table without the StopAutoBackup column also counts as not disabled.
            If ProgDr.Table IsNot Nothing AndAlso Not ProgDr.Table.Columns.Contains("StopAutoBackup") Then Return False

            ' Only a value equal to 1 disables automatic backup; any other value keeps it on. A
            ' failed read also lands in the Catch below and returns False.
            Return OBJ.ToDec(ProgDr("StopAutoBackup"), Nothing) = 1
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Checks run in order and the first match returns True: the main-server setting, then a DATA
    ''' folder next to the executable, then a non-blank SharingPath.
    ''' </summary>
    Public Function IsBackupOwnerDevice() As Boolean

        If My.Settings.IsMainServer Then Return True

        Try
            ' A failure while probing the folder is swallowed so the SharingPath check still runs.
            If IO.Directory.Exists(Application.StartupPath & "\DATA") Then Return True
        Catch
        End Try

        If System.Convert.ToString(SharingPath).Trim <> "" Then Return True

        Return False

    End Function

    ''' <summary>
    ''' تجهيز مكان النسخ الاحتياطي حسب إعداد الأب/الفرع:
    ''' محلي = داخل حقيبة البرنامج مع اسم يشمل رقم الفرع
    ''' خارجي = مسار شبكة/خادم كما تم إدخاله من شاشة المسار
    ''' </summary>
    Public Function PrepareBackupFolder(ByRef backupFolderPath As String,
                                        Optional showMessages As Boolean = True,
                                        Optional connectionString As String = Nothing) As Boolean
        ' On success backupFolderPath holds the folder to write into. Any exception returns False,
        ' and the dialog appears only when showMessages is True.
        Try
            ' With no connection string given, one is built from the global login values; the last
            ' argument is True when the name_sa setting is non-empty.
            If String.IsNullOrWhiteSpace(connectionString) Then
                connectionString = SilaDatabaseBackupService.ConnectionFor(
                    CStr(ServerName),
                    CStr(AccessPort),
                    CStr(DataBaseName),
                    CStr(UserID),
                    CStr(UserPassword),
                    My.Settings.name_sa <> "")
            End If

            ' The location stored in the database decides whether the folder is local under the
            ' startup path or an external path as entered.
            Dim location As SilaDatabaseBackupLocation = SilaDatabaseBackupService.ReadLocation(connectionString)
            backupFolderPath = SilaDatabaseBackupService.ResolveBackupFolder(
                location,
                Application.StartupPath,
                System.Convert.ToString(SharingPath))

            ' External locations return at once: no folder is created and no free space is checked
            ' from this machine.
            If Not location.IsLocal Then Return True

            ' CreateDirectory does nothing when the folder already exists, so repeated calls are
            ' harmless.
            IO.Directory.CreateDirectory(backupFolderPath)

            ' DriveInfo accepts only drive roots, so UNC paths starting with \\ skip the
            ' free-space check.
            If Not backupFolderPath.StartsWith("\\", StringComparison.Ordinal) Then
                Dim backupDriveRoot As String = IO.Path.GetPathRoot(backupFolderPath)
                If Not String.IsNullOrWhiteSpace(backupDriveRoot) Then
                    Dim backupDrive As New IO.DriveInfo(backupDriveRoot)
                    ' A drive that is not ready skips the check. A ready drive with, for example,
                    ' 900 MiB free is below the limit, so the call returns False and earlier
                    ' backups are left untouched.
                    If backupDrive.IsReady AndAlso backupDrive.AvailableFreeSpace < MinimumBackupFreeBytes Then
                        If showMessages Then
                            DevExpress.XtraEditors.XtraMessageBox.Show("لم يتم أخذ نسخة احتياطية: مساحة وحدة التخزين غير كافية. النسخ السابقة محفوظة؛ وفر مساحة أو اختر مكاناً آخر.", "النسخ الإحتياطي", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                        Return False
                    End If
                End If
            End If

            Return True
        Catch ex As Exception
            If showMessages Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("يوجد خطأ في تجهيز مجلد النسخ الإحتياطي.",
                    ex, "VelratoBackupFolderService.PrepareBackupFolder", Nothing,
                    "يوجد خطأ في تجهيز مجلد النسخ الإحتياطي" & vbCrLf & ex.Message,
                    MessageBoxIcon.Warning, "")
            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Produces a unique .bak path inside the prepared folder. It returns False without touching
    ''' backupFileName when the folder cannot be prepared.
    ''' </summary>
    Public Function BuildDatabaseBackupPath(filePrefixAfterDatabaseName As String,
                                            ByRef backupFileName As String,
                                            Optional showMessages As Boolean = True,
                                            Optional connectionString As String = Nothing) As Boolean
        Dim backupPath As String = ""
        If Not PrepareBackupFolder(backupPath, showMessages, connectionString) Then Return False

        ' If() only replaces Nothing; an empty DataBaseName stays empty, so the name then starts
        ' with the prefix.
        Dim safeDatabaseName = If(DataBaseName, "VelratoDatabase") & filePrefixAfterDatabaseName
        ' The prefix is joined before sanitising, so invalid characters in either part become
        ' underscores.
        For Each invalidChar In IO.Path.GetInvalidFileNameChars()
            safeDatabaseName = safeDatabaseName.Replace(invalidChar, "_"c)
        Next

        ' The name is database name, prefix, timestamp to milliseconds, "_" and a 32-digit hex
        ' GUID, so two backups in the same millisecond still get different files.
        backupFileName = SilaDatabaseBackupService.CombineServerPath(
            backupPath,
            safeDatabaseName & Format(Now, "yyyy-MM-dd_HH.mm.ss.fff") & "_" & Guid.NewGuid().ToString("N") & ".bak")
        Return True
    End Function

    ''' <summary>
    ''' Unlike BuildDatabaseBackupPath, this always uses a Backup folder under the startup path and
    ''' ignores the stored location. It reports problems through errorText and never shows a dialog.
    ''' </summary>
    Public Function BuildBestEffortMigrationBackupPath(filePrefixAfterDatabaseName As String,
                                                       ByRef backupFileName As String,
                                                       ByRef errorText As String) As Boolean
        Try
            backupFileName = ""
            errorText = ""

            Dim backupPath As String = IO.Path.Combine(Application.StartupPath, "Backup")
            If Not IO.Directory.Exists(backupPath) Then
                IO.Directory.CreateDirectory(backupPath)
            End If

            Dim backupDriveRoot As String = IO.Path.GetPathRoot(backupPath)
            If Not String.IsNullOrWhiteSpace(backupDriveRoot) Then
                Dim backupDrive As New IO.DriveInfo(backupDriveRoot)
                ' Low disk space is returned as a fixed code rather than a sentence, so callers
                ' can tell it apart from exception text.
                If backupDrive.IsReady AndAlso backupDrive.AvailableFreeSpace < MinimumBackupFreeBytes Then
                    errorText = "OPTIONAL_MIGRATION_BACKUP_LOW_DISK_SPACE"
                    Return False
                End If
            End If

            ' The name is trimmed and a blank name falls back to the default, unlike
            ' BuildDatabaseBackupPath.
            Dim safeDatabaseName = If(DataBaseName Is Nothing, "", DataBaseName.Trim)
            If safeDatabaseName = "" Then safeDatabaseName = "VelratoDatabase"

            For Each invalidChar In IO.Path.GetInvalidFileNameChars()
                safeDatabaseName = safeDatabaseName.Replace(invalidChar, "_"c)
            Next

            ' There is no GUID here, so two calls with the same prefix within one millisecond give
            ' the same path.
            backupFileName = IO.Path.Combine(backupPath, safeDatabaseName & filePrefixAfterDatabaseName & Format(Now, "yyyy-MM-dd_HH.mm.ss.fff") & ".bak")
            Return True
        Catch ex As Exception
            errorText = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The same connection string is used to prepare the folder and to run the backup, so a
    ''' password override applies to both steps.
    ''' </summary>
    Public Function CreateDatabaseBackup(filePrefixAfterDatabaseName As String,
                                         ByRef backupFileName As String,
                                         ByRef errorText As String,
                                         Optional passwordOverride As String = Nothing,
                                         Optional showMessages As Boolean = True) As Boolean
        Try
            backupFileName = ""
            errorText = ""

            ' Only Nothing falls back to the global password; an empty string is passed through as
            ' the override.
            Dim password = CStr(If(passwordOverride Is Nothing, UserPassword, passwordOverride))
            Dim connectionString As String = SilaDatabaseBackupService.ConnectionFor(CStr(ServerName), CStr(AccessPort), CStr(DataBaseName), CStr(UserID), password, My.Settings.name_sa <> "")

            ' Any folder dialogs were already shown inside PrepareBackupFolder; errorText only
            ' gets a generic sentence.
            If Not BuildDatabaseBackupPath(filePrefixAfterDatabaseName, backupFileName, showMessages, connectionString) Then
                errorText = "لم يتم تجهيز مجلد النسخ الإحتياطي."
                Return False
            End If

            Dim result As SilaDatabaseBackupResult = SilaDatabaseBackupService.BackupTo(connectionString, backupFileName)
            If Not result.Success Then
                errorText = result.Message
                Return False
            End If

            ' The path reported by the backup service replaces the planned one, so callers receive
            ' the file the service actually wrote.
            backupFileName = result.Path
            Return True
        Catch ex As Exception
            errorText = ex.Message
            Return False
        End Try
    End Function

End Module
