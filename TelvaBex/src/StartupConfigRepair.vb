Imports System.Configuration
Imports System.IO

''' <summary>
''' Handles corrupted user.config files (bad XML/whitespace) BEFORE MySettings
''' tries to open them. Call once at startup. Safe no-op when config is fine.
''' </summary>
Public Module StartupConfigRepair

    ''' <summary>
    ''' Check if user.config is corrupted; if so, back it up and restart.
    ''' Returns True only when it's safe to continue loading the app.
    ''' </summary>
    Public Function CheckAndRepair() As Boolean
        Try
            ' Reload followed by reading a setting forces user.config to be parsed here, so a
            ' parse error surfaces at this point and not later in the app.
            My.Settings.Reload()
            Dim _test = My.Settings.server_name
            Return True ' Everything loaded fine
        Catch ex As Exception
            ' The configuration error may be wrapped in other exceptions, so the whole
            ' InnerException chain is searched.
            Dim configEx = FindConfigError(ex)
            ' A bare Throw rethrows the exception with its original stack trace.
            If configEx Is Nothing Then Throw ' Not a config error -- let normal flow handle it
            Dim configFile = GetConfigFile(configEx)
            If BackupAndDelete(configFile) Then
                MessageBox.Show(
                    "تم إصلاح ملف إعدادات سيلا. سيتم تشغيل النظام من جديد." & vbCrLf &
                    "قد تحتاج إلى إدخال بيانات الاتصال مرة واحدة.",
                    "TelvaBex", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' The new instance is started before returning False. The caller must exit, or two
                ' instances will run.
                Diagnostics.Process.Start(Application.ExecutablePath)
                Return False ' New process launched -- this one should exit
            Else
                MessageBox.Show(
                    "تعذر إصلاح ملف الإعدادات تلقائياً. احذف الملف التالي يدوياً:" & vbCrLf & configFile,
                    "TelvaBex", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' This also returns False, so the caller must stop whenever the result is not
                ' True.
                Return False
            End If
        End Try
    End Function

    Private Function FindConfigError(ex As Exception) As ConfigurationErrorsException
        Dim current = ex
        While current IsNot Nothing
            Dim cfgEx = TryCast(current, ConfigurationErrorsException)
            If cfgEx IsNot Nothing Then Return cfgEx
            current = current.InnerException
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns an empty string when no error names a file. BackupAndDelete then falls back to
    ''' scanning the folders.
    ''' </summary>
    Private Function GetConfigFile(ex As Exception) As String
        Dim current = ex
        While current IsNot Nothing
            Dim cfgEx = TryCast(current, ConfigurationErrorsException)
            If cfgEx IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(cfgEx.Filename) Then
                Return cfgEx.Filename
            End If
            current = current.InnerException
        End While
        Return ""
    End Function

    ''' <summary>
    ''' Back up (copy with timestamp) and delete the corrupted config file
    ''' so MySettings skips the dead file on restart.
    ''' </summary>
    Private Function BackupAndDelete(filePath As String) As Boolean
        Try
            If Not String.IsNullOrWhiteSpace(filePath) AndAlso IO.File.Exists(filePath) Then
                ' The backup name appends ".bad_" plus the local time to the second. With
                ' overwrite set to True, two repairs within the same second keep only the later
                ' copy.
                Dim backup As String = filePath & ".bad_" & DateTime.Now.ToString("yyyyMMdd_HHmmss")
                IO.File.Copy(filePath, backup, True)
                IO.File.Delete(filePath)
                Return True
            End If
            ' Fallback: search common config base directories
            Dim baseDir As String = Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                "Velrato_Technology")
            If Directory.Exists(baseDir) Then
                Dim deleted As Boolean = False
                ' Every subfolder is scanned, so matching user.config files for all versions are
                ' backed up and deleted.
                For Each f As String In Directory.GetFiles(baseDir, "user.config", SearchOption.AllDirectories)
                    ' Deletion is limited to paths containing this executable's name marker.
                    If f.IndexOf("TelvaBex.exe_Url_", StringComparison.OrdinalIgnoreCase) >= 0 Then
                        Dim backup As String = f & ".bad_" & DateTime.Now.ToString("yyyyMMdd_HHmmss")
                        IO.File.Copy(f, backup, True)
                        IO.File.Delete(f)
                        deleted = True
                    End If
                Next
                Return deleted
            End If
        Catch
            ' Any I/O or permission failure returns False, which leads to the manual-deletion
            ' message.
            Return False
        End Try
        Return False
    End Function

End Module
