' Writes attachment bytes into a fresh subfolder of a preview cache and opens the file with the
' default application. ZaldaTorAttachmentOpenService checks the content and the extension, prunes
' cache folders older than a day, writes the file, then hands its path to an
' IZaldaTorDefaultFileLauncher; ZaldaTorDefaultFileLauncher is the shell-based launcher. If
' writing or launching fails, the new folder is removed and the original error is rethrown.
Imports System.IO
Imports ZaldaTor.Core

Public NotInheritable Class ZaldaTorDefaultFileLauncher
    Implements IZaldaTorDefaultFileLauncher

    Public Sub Open(filePath As String) Implements IZaldaTorDefaultFileLauncher.Open
        If String.IsNullOrWhiteSpace(filePath) Then
            Throw New ArgumentException("Attachment path is required.", NameOf(filePath))
        End If

        ' UseShellExecute lets the shell pick the application registered for the file's extension
        ' instead of starting the file as a program.
        Process.Start(New ProcessStartInfo(filePath) With {
            .UseShellExecute = True
        })
    End Sub

End Class

Public NotInheritable Class ZaldaTorAttachmentOpenService

    ''' <summary>
    ''' Compared case-insensitively, so "REPORT.PDF" passes.
    ''' </summary>
    Private Shared ReadOnly AllowedExtensions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        ".jpg", ".jpeg", ".png", ".pdf", ".docx", ".xlsx", ".txt", ".wav"
    }

    Private ReadOnly _cacheRoot As String
    Private ReadOnly _launcher As IZaldaTorDefaultFileLauncher

    Public Sub New(cacheRoot As String, launcher As IZaldaTorDefaultFileLauncher)
        If String.IsNullOrWhiteSpace(cacheRoot) Then
            Throw New ArgumentException("Preview cache path is required.", NameOf(cacheRoot))
        End If
        If launcher Is Nothing Then
            Throw New ArgumentNullException(NameOf(launcher))
        End If

        ' Stored as a full path, so later combined paths do not depend on the current directory.
        _cacheRoot = Path.GetFullPath(cacheRoot)
        _launcher = launcher
    End Sub

    Public Function OpenWithDefaultApplication(fileName As String, content As Byte()) As String
        If content Is Nothing OrElse content.Length = 0 Then
            Throw New InvalidDataException("Attachment content is empty.")
        End If

        ' The extension is checked on the sanitized name, the same name the file is written under.
        Dim safe_name = SupportAttachmentPolicy.SanitizeDownloadFileName(fileName)
        Dim extension = Path.GetExtension(safe_name)
        If Not AllowedExtensions.Contains(extension) Then
            Throw New InvalidDataException("Attachment extension is not allowed.")
        End If

        Directory.CreateDirectory(_cacheRoot)
        CleanupStaleDirectories()

        ' Each open gets its own GUID folder, so two attachments with the same name never
        ' overwrite each other.
        Dim target_directory = Path.Combine(_cacheRoot, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(target_directory)
        Dim target_path = Path.Combine(target_directory, safe_name)
        Try
            File.WriteAllBytes(target_path, content)
            _launcher.Open(target_path)
            Return target_path
        Catch
            ' A failed cleanup is swallowed, so the caller sees the exception from writing or
            ' launching.
            Try
                If Directory.Exists(target_directory) Then
                    Directory.Delete(target_directory, True)
                End If
            Catch
            End Try
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Best effort: any error, including one while listing the cache root, is ignored so cleanup
    ''' never stops an open.
    ''' </summary>
    Private Sub CleanupStaleDirectories()
        Try
            For Each directory_path In Directory.GetDirectories(_cacheRoot)
                Try
                    ' A folder last written more than 24 hours ago is deleted; one that cannot be
                    ' deleted is skipped and tried again on the next open.
                    If Directory.GetLastWriteTimeUtc(directory_path) < DateTime.UtcNow.AddDays(-1) Then
                        Directory.Delete(directory_path, True)
                    End If
                Catch
                End Try
            Next
        Catch
        End Try
    End Sub

End Class
