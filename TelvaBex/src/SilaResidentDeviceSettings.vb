' Keeps per-user registry settings for the resident main device: the Windows Run entry that starts
' the program at logon, and a default company remembered for each server and catalog pair. Every
' write is read back and compared, and a mismatch throws InvalidOperationException. Startup
' changes are guarded so that a Run value under the product name that points at another executable
' is never overwritten or removed.
Imports Microsoft.Win32
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Public NotInheritable Class SilaResidentDeviceSettings
    Private Const RunPath As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    Private Const DevicePath As String = "Software\TelvaBex\ResidentMainDevice"
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Counts a Run value as this program's when it equals the startup command, the bare executable
    ''' path or the quoted path, ignoring case, so entries written in any of those forms can be
    ''' replaced or removed.
    ''' </summary>
    Public Shared Function IsOwnedCommand(value As String, executablePath As String) As Boolean
        Return String.Equals(value, SilaResidentStartupPolicy.StartupCommand(executablePath), StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(value, executablePath, StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(value, """" & executablePath & """", StringComparison.OrdinalIgnoreCase)
    End Function
    Public Shared Sub SetStartup(enable As Boolean)
        Using run = Registry.CurrentUser.CreateSubKey(RunPath)
            ' Convert.ToString turns a missing value into an empty string, so on a first run
            ' Length is 0 and the ownership check is skipped.
            Dim current = Convert.ToString(run.GetValue(Application.ProductName))
            If current.Length > 0 AndAlso Not IsOwnedCommand(current, Application.ExecutablePath) Then
                Throw New InvalidOperationException("يوجد إعداد تشغيل تابع لمسار آخر؛ لم يتم تغييره.")
            End If
            If enable Then
                run.SetValue(Application.ProductName, SilaResidentStartupPolicy.StartupCommand(Application.ExecutablePath), RegistryValueKind.String)
                If Not String.Equals(Convert.ToString(run.GetValue(Application.ProductName)), SilaResidentStartupPolicy.StartupCommand(Application.ExecutablePath), StringComparison.OrdinalIgnoreCase) Then
                    Throw New InvalidOperationException("تعذر التحقق من حفظ التشغيل التلقائي.")
                End If
            ElseIf current.Length > 0 Then
                ' Deletes only when a value existed; the False argument keeps DeleteValue from
                ' throwing if the value is gone by then.
                run.DeleteValue(Application.ProductName, False)
                If run.GetValue(Application.ProductName) IsNot Nothing Then Throw New InvalidOperationException("تعذر إلغاء التشغيل التلقائي.")
            End If
        End Using
    End Sub
    Public Shared Function IsStartupEnabled() As Boolean
        Using run = Registry.CurrentUser.OpenSubKey(RunPath, False)
            ' Only the exact startup command counts as enabled; a bare or quoted path that
            ' IsOwnedCommand accepts reports False here.
            Return run IsNot Nothing AndAlso String.Equals(Convert.ToString(run.GetValue(Application.ProductName)), SilaResidentStartupPolicy.StartupCommand(Application.ExecutablePath), StringComparison.OrdinalIgnoreCase)
        End Using
    End Function
    Private Shared Function ContextPath(server As String, catalog As String) As String
        Using sha = SHA256.Create()
            ' Trims and upper-cases both parts and treats Nothing as empty, so " srv " with "Db"
            ' and "SRV" with "db" both hash "SRV|DB" to the same subkey; the hex digest is 64
            ' characters once the dashes are removed.
            Dim context = (If(server, "").Trim().ToUpperInvariant() & "|" & If(catalog, "").Trim().ToUpperInvariant())
            Return "Software\TelvaBex\ResidentMainDevice\" & BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(context))).Replace("-", "")
        End Using
    End Function
    Public Shared Function ReadDefault(server As String, catalog As String) As String
        Using key = Registry.CurrentUser.OpenSubKey(ContextPath(server, catalog), False)
            Return If(key Is Nothing, "", Convert.ToString(key.GetValue("DefaultCompanyKey", "")))
        End Using
    End Function
    Public Shared Sub SaveDefault(server As String, catalog As String, companies As DataTable, selectedKey As String)
        Dim resolved = SilaResidentStartupPolicy.ResolveDefault(companies, selectedKey)
        ' Rejects a blank selection and any key that ResolveDefault cannot resolve against the
        ' supplied table, before the registry is touched.
        If String.IsNullOrWhiteSpace(selectedKey) OrElse resolved.Length = 0 Then Throw New InvalidOperationException("اختر شركة واحدة موجودة في سجل الشركات الحالي.")
        Using key = Registry.CurrentUser.CreateSubKey(ContextPath(server, catalog))
            key.SetValue("DefaultCompanyKey", resolved, RegistryValueKind.String)
            If Convert.ToString(key.GetValue("DefaultCompanyKey")) <> resolved Then Throw New InvalidOperationException("تعذر التحقق من حفظ الشركة الافتراضية.")
        End Using
    End Sub
End Class
