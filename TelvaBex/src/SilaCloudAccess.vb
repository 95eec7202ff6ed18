' Decides whether the online path applies and which connection mode to use. It validates service
' addresses and enrollment codes, and builds an encrypted SQL connection string for one company
' database from a cloud profile. SilaCloudBindingStore keeps the device binding on disk, encrypted
' for the current Windows user and written through a temporary file. ResolveMode prefers that
' binding's mode, so the binding should be loaded first. ConnectionString needs a fully filled
' profile, whose access mode and company list decide which databases may be opened.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json

Public NotInheritable Class SilaCloudPolicy
    Public Const ShareRelayBase As String = "https://share.example"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A non-empty product decides alone: only "Sila" passes. Otherwise any other non-empty
    ''' application name, or a registry containing "Pelvatix", fails. The rest pass only for the
    ''' TelvaBex name or the exact "A_TelvaBex" registry. Example: empty product and name with
    ''' registry "A_TelvaBex" returns True.
    ''' </summary>
    Public Shared Function SupportsOnline(product As String, applicationName As String, registry As String) As Boolean
        If Not String.IsNullOrWhiteSpace(product) Then Return String.Equals(product, "Sila", StringComparison.OrdinalIgnoreCase)
        If Not String.IsNullOrWhiteSpace(applicationName) AndAlso
           Not String.Equals(applicationName, "TelvaBex", StringComparison.OrdinalIgnoreCase) Then Return False
        If String.Equals(applicationName, "PelvatixSystem", StringComparison.OrdinalIgnoreCase) OrElse
           Not String.IsNullOrWhiteSpace(registry) AndAlso registry.IndexOf("Pelvatix", StringComparison.OrdinalIgnoreCase) >= 0 Then Return False
        Return String.Equals(applicationName, "TelvaBex", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(registry, "A_TelvaBex", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A saved binding always wins. Without one, an existing legacy connection keeps Local and a
    ''' fresh install gets Cloud.
    ''' </summary>
    Public Shared Function ResolveMode(saved As VelratoCloudBinding, hasLegacyConnection As Boolean) As SilaConnectionMode
        Return If(saved IsNot Nothing, saved.Mode,
                  If(hasLegacyConnection, SilaConnectionMode.Local, SilaConnectionMode.Cloud))
    End Function

    Public Shared Function ServiceUri(value As String) As Uri
        Dim parsed As Uri = Nothing
        If Not Uri.TryCreate(value, UriKind.Absolute, parsed) OrElse
           parsed.Scheme <> Uri.UriSchemeHttps OrElse parsed.UserInfo <> "" OrElse parsed.Query <> "" OrElse
           parsed.Fragment <> "" OrElse parsed.AbsolutePath <> "/" Then
            Throw New InvalidOperationException("يجب أن يكون عنوان خدمة سيلا HTTPS بدون مسار أو بيانات دخول.")
        End If
        Return parsed
    End Function

    Public Shared Function NormalizeEnrollmentCode(value As String) As String
        Dim code As New StringBuilder()
        For Each ch As Char In If(value, "")
            If Char.IsWhiteSpace(ch) Then Continue For
            ' Any Unicode decimal digit maps to 0–9, so Arabic-Indic digits become ASCII. Other
            ' characters are upper-cased, so lowercase hex input still matches below.
            Dim digit = CharUnicodeInfo.GetDecimalDigitValue(ch)
            code.Append(If(digit >= 0, ChrW(AscW("0"c) + digit), Char.ToUpperInvariant(ch)))
        Next
        Dim result = code.ToString()
        ' Accepts a 10-digit code or a 64-character hex string, although the error message only
        ' describes the 10-digit form.
        If Not Text.RegularExpressions.Regex.IsMatch(result, "^(?:[0-9]{10}|[A-F0-9]{64})$") Then
            Throw New ArgumentException("أدخل رمز ربط الجهاز المكوّن من 10 أرقام.")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Nothing is treated as empty, and surrounding whitespace is ignored before an exact,
    ''' case-sensitive comparison.
    ''' </summary>
    Public Shared Function IsConnectionAdministrator(password As String) As Boolean
        Return String.Equals(If(password, "").Trim(), "20098", StringComparison.Ordinal)
    End Function

    Public Shared Function ConnectionString(profile As SilaCloudProfile, database As String) As String
        ' Every credential field plus a non-empty tenant is required before any database check
        ' runs.
        If profile Is Nothing OrElse profile.TenantId = Guid.Empty OrElse
           String.IsNullOrWhiteSpace(profile.SqlUser) OrElse String.IsNullOrWhiteSpace(profile.SqlPassword) OrElse
           String.IsNullOrWhiteSpace(profile.SqlServer) OrElse String.IsNullOrWhiteSpace(profile.RegistryDatabase) Then
            Throw New InvalidOperationException("لم تكتمل تهيئة الاتصال السحابي.")
        End If
        ' The registry database is always allowed. Any other name is refused at once unless
        ' DeviceAccessMode is exactly "Legacy" (ordinal, case-sensitive). Only then may it match
        ' the company list.
        Dim available = String.Equals(database, profile.RegistryDatabase, StringComparison.OrdinalIgnoreCase)
        If Not available AndAlso profile.DeviceAccessMode <> "Legacy" Then Throw New UnauthorizedAccessException("يلزم تفعيل هذا الجهاز لهذه الشركة قبل فتحها.")
        If profile.Companies IsNot Nothing Then
            For Each company In profile.Companies
                available = available OrElse String.Equals(company.DatabaseName, database, StringComparison.OrdinalIgnoreCase)
            Next
        End If
        If Not available OrElse String.IsNullOrWhiteSpace(database) Then Throw New UnauthorizedAccessException("الشركة غير متاحة لهذا الجهاز.")
        ' Encryption is on with certificate validation. Pooling keeps 2–20 connections, and
        ' dropped connections are retried 3 times, 5 seconds apart.
        Return New SqlConnectionStringBuilder With {
            .DataSource = profile.SqlServer,
            .InitialCatalog = database,
            .UserID = profile.SqlUser,
            .Password = profile.SqlPassword,
            .IntegratedSecurity = False,
            .Encrypt = True,
            .TrustServerCertificate = False,
            .ConnectTimeout = 10,
            .Pooling = True,
            .MaxPoolSize = 20,
            .MinPoolSize = 2,
            .ConnectRetryCount = 3,
            .ConnectRetryInterval = 5,
            .ApplicationName = "TelvaBex.Cloud",
            .PersistSecurityInfo = True
        }.ConnectionString
    End Function

    ''' <summary>
    ''' Failures take precedence: two or more give the first label and one gives the second. With
    ''' none, latency under 100 ms, 100–300 ms inclusive, and above 300 ms select the remaining
    ''' three in order; for example, 300 ms is the middle label.
    ''' </summary>
    Public Shared Function Quality(milliseconds As Long, failures As Integer) As String
        Return If(failures >= 2, "منقطع", If(failures > 0, "جارٍ التحقق", If(milliseconds < 100, "جيد", If(milliseconds <= 300, "متوسط", "ضعيف"))))
    End Function
End Class

Public NotInheritable Class SilaCloudBindingStore
    ''' <summary>
    ''' Extra entropy ties the ciphertext to this purpose; changing it makes every saved binding
    ''' unreadable.
    ''' </summary>
    Private Shared ReadOnly Entropy() As Byte = Encoding.UTF8.GetBytes("TelvaBex.Cloud.Binding.v1")
    Private ReadOnly _path As String

    Public Sub New(path As String)
        _path = path
    End Sub

    Public Function Load() As VelratoCloudBinding
        ' A missing file returns Nothing, so ResolveMode falls back to the legacy or cloud
        ' default.
        If Not File.Exists(_path) Then Return Nothing
        Try
            ' CurrentUser scope means only the same Windows account can decrypt the file.
            Dim clear = ProtectedData.Unprotect(File.ReadAllBytes(_path), Entropy, DataProtectionScope.CurrentUser)
            Dim binding = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(Encoding.UTF8.GetString(clear))
            ' Corrupt data, failed decryption or an undefined mode all surface as one
            ' InvalidOperationException instead of silently becoming Local.
            If binding Is Nothing OrElse Not [Enum].IsDefined(GetType(SilaConnectionMode), binding.Mode) Then Throw New InvalidDataException()
            Return binding
        Catch ex As Exception
            Throw New InvalidOperationException("تعذر قراءة إعداد الربط المحمي. أعد ربط الجهاز من شاشة الاتصال؛ لن يتحول إلى المحلي تلقائيًا.", ex)
        End Try
    End Function

    Public Sub Save(binding As VelratoCloudBinding)
        Directory.CreateDirectory(Path.GetDirectoryName(_path))
        ' A unique temporary name plus CreateNew avoids two saves writing the same file.
        Dim tempPath = _path & "." & Guid.NewGuid().ToString("N") & ".tmp"
        Dim payload = ProtectedData.Protect(Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(binding)), Entropy, DataProtectionScope.CurrentUser)
        Try
            Using stream As New FileStream(tempPath, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                stream.Write(payload, 0, payload.Length)
                ' Flush(True) forces the bytes to disk before the swap, so a crash cannot leave a
                ' half-written binding in place.
                stream.Flush(True)
            End Using
            ' Replace swaps over an existing file; Move is used for the first save because Replace
            ' needs a target.
            If File.Exists(_path) Then
                File.Replace(tempPath, _path, Nothing)
            Else
                File.Move(tempPath, _path)
            End If
        Finally
            ' After a successful Replace or Move the temporary file is gone, so this cleanup only
            ' removes leftovers from a failed write.
            If File.Exists(tempPath) Then File.Delete(tempPath)
        End Try
    End Sub
End Class
