' Backs up the application database and checks the .bak file with RESTORE VERIFYONLY. It then
' compresses the file with the command-line RAR tool and uploads the archive over SFTP into a
' per-client folder named from TblInfo.ClientName. Finally it prunes that folder to the three
' newest .rar files. ManualBackupToCloud is the only public entry: it calls RunManualCloudBackup,
' which throws at the first failed step, and turns the outcome into a message box. Steps run
' strictly in order, and only the local .rar is removed afterwards; the .bak stays on disk.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Linq
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors
Imports Renci.SshNet
Imports Renci.SshNet.Common
Imports Renci.SshNet.Sftp

''' <summary>
''' Keeps no instance state; each call works only from constants, its arguments and the global OBJ
''' and FrmMain objects.
''' </summary>
Public Class VelratoBackupManager

    Private Const SftpHost As String = "files.remote-store.example"
    Private Const SftpPort As Integer = 8003
    Private Const SftpUser As String = "archive_account"
    Private Const SftpPassword As String = "<SFTP_PASSWORD>"
    Private Const SftpExpectedHostKeySha256 As String = ""

    ' مجلد الأساس داخل السيرفر
    Private Const RemoteBaseFolderName As String = "VelratoBackups"

    ''' <summary>
    ''' تنفيذ نسخة احتياطية يدوية:
    ''' 1) إنشاء BAK بالاعتماد على دالة FrmMain.DB_BackUp الحالية
    ''' 2) التحقق من الملف
    ''' 3) ضغطه إلى RAR
    ''' 4) رفعه إلى خادم SFTP داخل مجلد VelratoBackups/اسم العميل
    ''' 5) الاحتفاظ بآخر 3 ملفات فقط داخل مجلد العميل
    ''' </summary>
    Public Function ManualBackupToCloud() As Boolean
        Try
            ' The summary string returned here is discarded; the user sees a fixed success text.
            RunManualCloudBackup()

            XtraMessageBox.Show(
                "تم رفع النسخة الاحتياطية بنجاح.",
                "نجاح",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information)

            Return True

        Catch ex As Exception
            ' Only one level of inner exception is added, which is enough for SqlClient and
            ' SSH.NET wrappers.
            Dim m As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                m &= vbNewLine & ex.InnerException.Message
            End If

            XtraMessageBox.Show(
                "فشل رفع النسخة الاحتياطية." & vbNewLine & m,
                "خطأ",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' العملية الكاملة
    ''' BAK -> Verify -> RAR -> SFTP
    ''' </summary>
    Private Function RunManualCloudBackup() As String
        Dim sqlConn As String = GetAppSqlConnectionString()
        If String.IsNullOrWhiteSpace(sqlConn) Then
            Throw New Exception("لم يتم العثور على Connection String صحيح.")
        End If

        ' A malformed connection string makes the builder throw, and the Catch in
        ' ManualBackupToCloud reports it.
        Dim csb As New SqlConnectionStringBuilder(sqlConn)
        If String.IsNullOrWhiteSpace(csb.InitialCatalog) Then
            Throw New Exception("اسم قاعدة البيانات غير موجود داخل Connection String.")
        End If

        Dim dbName As String = csb.InitialCatalog.Trim()

        Dim clientFolderName As String = GetClientFolderNameFromDatabase(sqlConn)
        If String.IsNullOrWhiteSpace(clientFolderName) Then
            Throw New Exception("تعذر قراءة اسم العميل من قاعدة البيانات.")
        End If

        ' Sanitising can empty a name made only of dots, spaces or invalid characters, for example
        ' "...", hence the second check.
        clientFolderName = SanitizeNameForPath(clientFolderName)
        If String.IsNullOrWhiteSpace(clientFolderName) Then
            Throw New Exception("اسم العميل بعد التنظيف أصبح فارغًا. راجع الحقل المستخدم.")
        End If

        ' The path must be valid both on this machine, for File.Exists and RAR, and on the SQL
        ' Server host, because RESTORE VERIFYONLY reads the file from the server's disk.
        Dim bakPath As String = FrmMain.DB_BackUp()
        If String.IsNullOrWhiteSpace(bakPath) Then
            Throw New Exception("فشل إنشاء ملف النسخة الاحتياطية.")
        End If

        If Not IO.File.Exists(bakPath) Then
            Throw New Exception("ملف النسخة الاحتياطية غير موجود: " & bakPath)
        End If

        VerifySqlBackup(sqlConn, bakPath)

        ' The archive sits beside the .bak with the same base name. Any stale archive is deleted
        ' first because RAR's "a" command would add to an existing archive.
        Dim rarPath As String = IO.Path.ChangeExtension(bakPath, ".rar")
        If IO.File.Exists(rarPath) Then
            IO.File.Delete(rarPath)
        End If

        CompressBakToRar(bakPath, rarPath)

        UploadRarToSftpAndKeepLast3(rarPath, clientFolderName)

        ' The local archive is removed only after a successful upload; if an earlier step fails it
        ' stays on disk.
        TryDeleteLocalFile(rarPath)

        Return "تمت العملية بنجاح." & Environment.NewLine &
               "العميل: " & clientFolderName & Environment.NewLine &
               "القاعدة: " & dbName & Environment.NewLine &
               "الملف: " & IO.Path.GetFileName(rarPath)
    End Function

    Private Function GetAppSqlConnectionString() As String
        If OBJ Is Nothing Then
            Throw New Exception("المتغير OBJ غير مهيأ.")
        End If

        If OBJ.SQLconn Is Nothing Then
            Throw New Exception("اتصال SQL غير مهيأ.")
        End If

        If String.IsNullOrWhiteSpace(OBJ.SQLconn.ConnectionString) Then
            Throw New Exception("نص الاتصال فارغ.")
        End If

        Return OBJ.SQLconn.ConnectionString
    End Function

    ''' <summary>
    ''' Returns the first ClientName row, trimmed. An empty table or a NULL value gives "", which
    ''' the caller treats as failure.
    ''' </summary>
    Private Function GetClientFolderNameFromDatabase(sqlConnectionString As String) As String
        Using SQLconn As New SqlClient.SqlConnection(sqlConnectionString)
            SQLconn.Open()

            Dim sql As String = "SELECT TOP 1 ClientName FROM TblInfo"
            Using cmd As New SqlClient.SqlCommand(sql, SQLconn)
                cmd.CommandTimeout = 30

                Dim value As Object = cmd.ExecuteScalar()
                If value Is Nothing OrElse value Is DBNull.Value Then
                    Return ""
                End If

                Return value.ToString().Trim()
            End Using
        End Using
    End Function

    Private Sub VerifySqlBackup(sqlConnectionString As String, bakPath As String)
        Using SQLconn As New SqlClient.SqlConnection(sqlConnectionString)
            SQLconn.Open()

            Dim sql As String = "RESTORE VERIFYONLY FROM DISK = @bakPath"

            Using cmd As New SqlClient.SqlCommand(sql, SQLconn)
                cmd.Parameters.AddWithValue("@bakPath", bakPath)
                ' A timeout of 0 means no limit, since verifying a large backup can take longer
                ' than the default 30 seconds.
                cmd.CommandTimeout = 0
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Switches: a adds files, -ep1 stores the file without its folder, -m3 uses normal compression
    ''' and -idq keeps the tool quiet.
    ''' </summary>
    Private Sub CompressBakToRar(bakPath As String, rarPath As String)
        Dim rarExe As String = FindRarExe()

        If String.IsNullOrWhiteSpace(rarExe) OrElse Not IO.File.Exists(rarExe) Then
            Throw New Exception("لم يتم العثور على RAR.EXE. ثبت WinRAR أولًا أو عدل مساره.")
        End If

        Dim args As String =
            "a -ep1 -m3 -idq """ & rarPath & """ """ & bakPath & """"

        Using p As Process = Process.Start(New ProcessStartInfo() With {
            .FileName = rarExe,
            .Arguments = args,
            .UseShellExecute = False,
            .CreateNoWindow = True,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True,
            .WorkingDirectory = IO.Path.GetDirectoryName(bakPath)
        })

            If p Is Nothing Then
                Throw New Exception("فشل تشغيل WinRAR.")
            End If

            ' Both streams are read before WaitForExit so the tool cannot stall on a full output
            ' pipe while this thread waits.
            Dim stdOut As String = p.StandardOutput.ReadToEnd()
            Dim stdErr As String = p.StandardError.ReadToEnd()

            p.WaitForExit()

            If p.ExitCode <> 0 Then
                Throw New Exception(
                    "فشل ضغط الملف إلى RAR." & Environment.NewLine &
                    "ExitCode = " & p.ExitCode.ToString() & Environment.NewLine &
                    stdOut & Environment.NewLine &
                    stdErr)
            End If
        End Using

        ' An exit code of 0 without an archive on disk is still treated as a failure.
        If Not IO.File.Exists(rarPath) Then
            Throw New Exception("تم إنهاء WinRAR لكن ملف RAR غير موجود.")
        End If
    End Sub

    ''' <summary>
    ''' Only these fixed WinRAR install paths are tried, and the first one that exists wins; ""
    ''' means none was found and makes CompressBakToRar throw.
    ''' </summary>
    Private Function FindRarExe() As String
        Dim candidates As String() = {
            "C:\Program Files\WinRAR\Rar.exe",
            "C:\Program Files\WinRAR\rar.exe",
            "C:\Program Files (x86)\WinRAR\Rar.exe",
            "C:\Program Files (x86)\WinRAR\rar.exe"
        }

        For Each item In candidates
            If IO.File.Exists(item) Then
                Return item
            End If
        Next

        Return ""
    End Function

    Private Sub UploadRarToSftpAndKeepLast3(localRarPath As String, clientFolderName As String)
        Using sftp As New SftpClient(SftpHost, SftpPort, SftpUser, SftpPassword)

            ' Host key pinning applies only when an expected SHA-256 fingerprint is configured.
            ' The server is then trusted only on an exact ordinal match.
            If Not String.IsNullOrWhiteSpace(SftpExpectedHostKeySha256) Then
                AddHandler sftp.HostKeyReceived, Sub(sender As Object, e As Renci.SshNet.Common.HostKeyEventArgs)
                                                     e.CanTrust = String.Equals(e.FingerPrintSHA256, SftpExpectedHostKeySha256, StringComparison.Ordinal)
                                                 End Sub
            End If

            sftp.Connect()

            ' Paths hang off the login working directory, for example "/home/x" gives
            ' "/home/x/VelratoBackups/<client>/<name>.rar".
            Dim home As String = NormalizeRemotePath(sftp.WorkingDirectory)
            Dim remoteBaseFolder As String = NormalizeRemotePath(home & "/" & RemoteBaseFolderName)
            Dim remoteClientFolder As String = NormalizeRemotePath(remoteBaseFolder & "/" & clientFolderName)
            Dim remoteFilePath As String = NormalizeRemotePath(remoteClientFolder & "/" & Path.GetFileName(localRarPath))

            ' The base folder is created before the client folder; EnsureRemoteDirectory itself
            ' also builds every missing segment.
            EnsureRemoteDirectory(sftp, remoteBaseFolder)
            EnsureRemoteDirectory(sftp, remoteClientFolder)

            sftp.BufferSize = 32768

            Using fs As FileStream = File.OpenRead(localRarPath)
                ' The True argument overwrites an existing remote file of the same name instead of
                ' failing.
                sftp.UploadFile(fs, remoteFilePath, True)
            End Using

            ' Pruning runs after the upload so the new archive counts among the three kept.
            DeleteOldRemoteRarFiles(sftp, remoteClientFolder, 3)

            sftp.Disconnect()
        End Using
    End Sub

    ''' <summary>
    ''' Walks the path from the root and creates each missing segment. For
    ''' "/home/x/VelratoBackups/A" it checks "/home", then "/home/x", and so on. Blank segments from
    ''' doubled slashes are skipped.
    ''' </summary>
    Private Sub EnsureRemoteDirectory(client As SftpClient, remotePath As String)
        Dim target As String = NormalizeRemotePath(remotePath)

        If String.IsNullOrWhiteSpace(target) OrElse target = "/" Then Exit Sub

        Dim current As String = ""
        Dim parts As String() = target.Split("/"c)

        For Each part In parts
            Dim p = part.Trim()
            If String.IsNullOrWhiteSpace(p) Then Continue For

            current &= "/" & p

            If Not client.Exists(current) Then
                client.CreateDirectory(current)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only .rar files count, with the extension matched case-insensitively, ordered newest first
    ''' by LastWriteTimeUtc. With 5 files and keepCount 3, indexes 3 and 4 (the two oldest) are
    ''' deleted; folders and other files are never touched.
    ''' </summary>
    Private Sub DeleteOldRemoteRarFiles(client As SftpClient, remoteClientFolder As String, keepCount As Integer)
        Dim files As New List(Of SftpFile)()

        For Each item As ISftpFile In client.ListDirectory(remoteClientFolder)
            Dim f As SftpFile = DirectCast(item, SftpFile)
            If f Is Nothing Then Continue For
            If f.IsDirectory Then Continue For

            Dim ext As String = Path.GetExtension(f.Name)
            If Not String.Equals(ext, ".rar", StringComparison.OrdinalIgnoreCase) Then Continue For

            files.Add(f)
        Next

        Dim sorted = files.OrderByDescending(Function(f) f.LastWriteTimeUtc).ToList()

        If sorted.Count <= keepCount Then Exit Sub

        For i As Integer = keepCount To sorted.Count - 1
            client.DeleteFile(sorted(i).FullName)
        Next
    End Sub

    ''' <summary>
    ''' Turns backslashes into slashes, collapses repeated slashes and drops a trailing slash, so
    ''' "/home//x/" becomes "/home/x". Blank input and "/" both give "/".
    ''' </summary>
    Private Function NormalizeRemotePath(value As String) As String
        If String.IsNullOrWhiteSpace(value) Then Return "/"

        Dim p As String = value.Replace("\", "/")
        While p.Contains("//")
            p = p.Replace("//", "/")
        End While

        If p.Length > 1 Then p = p.TrimEnd("/"c)
        If String.IsNullOrWhiteSpace(p) Then p = "/"

        Return p
    End Function

    ''' <summary>
    ''' Example: "  Acme: Shop.  " is trimmed, ":" becomes "_", whitespace collapses and trailing
    ''' dots go, giving "Acme_ Shop". Names longer than 100 characters are cut before the final
    ''' trim.
    ''' </summary>
    Private Function SanitizeNameForPath(value As String) As String
        If value Is Nothing Then Return ""

        Dim v As String = value.Trim()

        For Each invalidChar As Char In Path.GetInvalidFileNameChars()
            v = v.Replace(invalidChar, "_"c)
        Next

        v = v.Replace("/", "_")
        v = v.Replace("\", "_")
        v = v.Replace(":", "_")

        v = Regex.Replace(v, "\s+", " ").Trim()

        If v.Length > 100 Then
            v = v.Substring(0, 100).Trim()
        End If

        v = v.Trim("."c, " "c)

        Return v
    End Function

    ''' <summary>
    ''' Errors are swallowed so a failed cleanup cannot turn a completed upload into a reported
    ''' failure.
    ''' </summary>
    Private Sub TryDeleteLocalFile(filePath As String)
        Try
            If File.Exists(filePath) Then
                File.Delete(filePath)
            End If
        Catch
        End Try
    End Sub

End Class
