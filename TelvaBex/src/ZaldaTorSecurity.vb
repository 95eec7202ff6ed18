' Supplies the platform helpers used around the support client. ZaldaTorDpapiProtector wraps
' Windows DPAPI with fixed entropy; it defaults to machine scope and can retry under the current
' user when unprotecting. ZaldaTorDeviceTokenStore persists a device token through any
' IZaldaTorDataProtector, using the same temp-then-Move/Replace write as the outbox.
' ZaldaTorProcessRunner runs a command with a timeout and returns its standard output.
' SilaRustDeskCommandRedactor masks a given secret and any --password argument in a string.
Imports System.IO
Imports System.Security.Cryptography

Public NotInheritable Class ZaldaTorDpapiProtector
    Implements IZaldaTorDataProtector

    ''' <summary>
    ''' Both Protect and Unprotect need this exact entropy. Changing it makes every previously
    ''' protected file unreadable.
    ''' </summary>
    Private Shared ReadOnly Entropy As Byte() = Text.Encoding.UTF8.GetBytes("TelvaBex.SupportClient.v1")
    Private ReadOnly _scope As DataProtectionScope
    Private ReadOnly _allowCurrentUserFallback As Boolean

    Public Sub New(Optional scope As DataProtectionScope = DataProtectionScope.LocalMachine,
                   Optional allowCurrentUserFallback As Boolean = True)
        _scope = scope
        _allowCurrentUserFallback = allowCurrentUserFallback
    End Sub

    Public ReadOnly Property Scope As DataProtectionScope
        Get
            Return _scope
        End Get
    End Property

    Public Function Protect(data() As Byte) As Byte() Implements IZaldaTorDataProtector.Protect
        If data Is Nothing Then Throw New ArgumentNullException(NameOf(data))
        Return ProtectedData.Protect(data, Entropy, _scope)
    End Function

    Public Function Unprotect(data() As Byte) As Byte() Implements IZaldaTorDataProtector.Unprotect
        If data Is Nothing Then Throw New ArgumentNullException(NameOf(data))
        Try
            Return ProtectedData.Unprotect(data, Entropy, _scope)
        Catch ex As CryptographicException When _allowCurrentUserFallback AndAlso _scope = DataProtectionScope.LocalMachine
            Return ProtectedData.Unprotect(data, Entropy, DataProtectionScope.CurrentUser)
        End Try
    End Function
End Class

Public NotInheritable Class ZaldaTorDeviceTokenStore
    Private ReadOnly _filePath As String
    Private ReadOnly _protector As IZaldaTorDataProtector

    Public Sub New(filePath As String, protector As IZaldaTorDataProtector)
        If String.IsNullOrWhiteSpace(filePath) Then Throw New ArgumentException("Token path is required.", NameOf(filePath))
        If protector Is Nothing Then Throw New ArgumentNullException(NameOf(protector))
        _filePath = Path.GetFullPath(filePath)
        _protector = protector
    End Sub

    ''' <summary>
    ''' Returns Nothing for a missing file, an I/O, access or decryption failure, or an unexpected
    ''' length. Callers get a copy of the bytes.
    ''' </summary>
    Public Function Load() As Byte()
        If Not File.Exists(_filePath) Then Return Nothing
        Try
            Dim token = _protector.Unprotect(File.ReadAllBytes(_filePath))
            ' Only a 32-byte token is accepted. Save takes any non-empty length, but other lengths
            ' load as Nothing.
            If token Is Nothing OrElse token.Length <> 32 Then Return Nothing
            Return CType(token.Clone(), Byte())
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is CryptographicException
            Return Nothing
        End Try
    End Function

    Public Sub Save(token() As Byte)
        If token Is Nothing OrElse token.Length = 0 Then Throw New ArgumentException("Support token is required.", NameOf(token))
        Dim directoryPath = Path.GetDirectoryName(_filePath)
        ' A bare file name has no directory part, so no directory is created.
        If Not String.IsNullOrWhiteSpace(directoryPath) Then Directory.CreateDirectory(directoryPath)
        Dim tempPath = _filePath & ".tmp"
        File.WriteAllBytes(tempPath, _protector.Protect(CType(token.Clone(), Byte())))
        If File.Exists(_filePath) Then
            File.Replace(tempPath, _filePath, Nothing)
        Else
            File.Move(tempPath, _filePath)
        End If
    End Sub

    Public Sub Clear()
        If File.Exists(_filePath) Then File.Delete(_filePath)
    End Sub
End Class

Public NotInheritable Class ZaldaTorProcessRunner
    Implements IZaldaTorProcessRunner

    ''' <summary>
    ''' The working directory is the executable's own folder. A bare file name yields an empty
    ''' directory and the default working directory.
    ''' </summary>
    Public Function Execute(fileName As String, arguments As String, timeout As TimeSpan) As String Implements IZaldaTorProcessRunner.Execute
        Dim startInfo As New ProcessStartInfo(fileName, arguments) With {
            .UseShellExecute = False,
            .CreateNoWindow = True,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True,
            .WorkingDirectory = Path.GetDirectoryName(fileName)
        }

        Using childProcess As Process = Process.Start(startInfo)
            If childProcess Is Nothing Then Return String.Empty
            ' Both pipes are drained asynchronously before waiting, so a child that fills its
            ' stdout or stderr buffer cannot block forever.
            Dim outputTask = childProcess.StandardOutput.ReadToEndAsync()
            Dim errorTask = childProcess.StandardError.ReadToEndAsync()
            ' The wait is clamped to at least 1 ms. The timeout must fit in Int32 milliseconds,
            ' about 24.8 days, or CInt throws OverflowException.
            If Not childProcess.WaitForExit(Math.Max(1, CInt(timeout.TotalMilliseconds))) Then
                Try
                    ' Kill can fail if the process has just exited. Either way a timeout yields an
                    ' empty string.
                    childProcess.Kill()
                Catch
                End Try
                Return String.Empty
            End If
            ' Standard error is read but discarded. Result blocks until stdout reaches end of
            ' stream.
            Return outputTask.Result
        End Using
    End Function
End Class

Public NotInheritable Class SilaRustDeskCommandRedactor
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A null value becomes empty and any non-empty secret is masked first. The regex then masks
    ''' whatever follows --password, case-insensitively: a quoted run or the next token. For
    ''' example, --password "a b" becomes --password ********.
    ''' </summary>
    Public Shared Function Redact(value As String, secret As String) As String
        Dim redacted = If(value, String.Empty)
        If Not String.IsNullOrEmpty(secret) Then redacted = redacted.Replace(secret, "********")
        Return Text.RegularExpressions.Regex.Replace(redacted,
                                                     "(?i)(--password\s+)(\""[^\""\r\n]*\""|\S+)",
                                                     "$1********")
    End Function
End Class
