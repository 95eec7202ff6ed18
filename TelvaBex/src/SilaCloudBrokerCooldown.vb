' Keeps per-session cooldown records for a cloud broker in a small JSON file and declares the
' record and answer types that go with it. Load reads the file's "sessions" object into a
' dictionary keyed by session string, and Save writes such a dictionary back under version 1.
' Neither raises: Load returns an empty dictionary on a blank path, a missing file or bad JSON,
' and Save does nothing in those cases. The token source here always yields an empty string.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json.Linq

Friend NotInheritable Class SilaCloudBrokerCooldown
    Public Property Code As String
    Public Property Http As Integer
    ''' <summary>
    ''' Round-trips through the file as raw ticks and is rebuilt with Kind Utc on load.
    ''' </summary>
    Public Property UntilUtc As DateTime
    Public Property Attempts As Integer
End Class

Friend NotInheritable Class SilaWhatsAppNoAccountTokenSource
    Implements ISilaWhatsAppAccountTokenSource

    Public Function GetAccountToken() As String Implements ISilaWhatsAppAccountTokenSource.GetAccountToken
        Return String.Empty
    End Function
End Class

Friend NotInheritable Class SilaCloudBrokerCooldownFile
    Implements ISilaCloudBrokerCooldownStore

    Private ReadOnly _path As String

    Friend Sub New(path As String)
        _path = path
    End Sub

    Public Function Load() As Dictionary(Of String, SilaCloudBrokerCooldown) Implements ISilaCloudBrokerCooldownStore.Load
        Dim result As New Dictionary(Of String, SilaCloudBrokerCooldown)(StringComparer.Ordinal)
        If String.IsNullOrWhiteSpace(_path) Then Return result
        Try
            If Not File.Exists(_path) Then Return result
            Dim root = JObject.Parse(File.ReadAllText(_path, Encoding.UTF8))
            Dim sessions = TryCast(root("sessions"), JObject)
            If sessions Is Nothing Then Return result
            For Each item As JProperty In sessions.Properties()
                Dim row = TryCast(item.Value, JObject)
                ' The key must be one to nine ASCII digits as a whole string, so "12345" is kept
                ' while "12a" or "1234567890" is skipped.
                If row Is Nothing OrElse Not System.Text.RegularExpressions.Regex.IsMatch(item.Name, "\A[0-9]{1,9}\z") Then Continue For
                Dim code = Convert.ToString(row("code"), CultureInfo.InvariantCulture)
                ' A null code becomes empty and fails. A valid code is "WA_" followed by 1 to 72
                ' uppercase letters, digits or underscores.
                If Not System.Text.RegularExpressions.Regex.IsMatch(If(code, String.Empty), "\AWA_[A-Z0-9_]{1,72}\z") Then Continue For
                result(item.Name) = New SilaCloudBrokerCooldown() With {
                    .Code = code,
                    .Http = CInt(row.Value(Of Long)("http")),
                    .UntilUtc = New DateTime(row.Value(Of Long)("untilUtcTicks"), DateTimeKind.Utc),
                    .Attempts = CInt(row.Value(Of Long)("attempts"))
                }
            Next
        Catch
        End Try
        ' The try wraps the whole loop, so an exception while reading one row stops the loop but
        ' keeps the rows already added.
        Return result
    End Function

    Public Sub Save(entries As Dictionary(Of String, SilaCloudBrokerCooldown)) Implements ISilaCloudBrokerCooldownStore.Save
        If String.IsNullOrWhiteSpace(_path) Then Return
        Try
            Dim sessions As New JObject()
            For Each item In entries
                sessions(item.Key) = New JObject() From {
                    {"code", item.Value.Code},
                    {"http", item.Value.Http},
                    {"untilUtcTicks", item.Value.UntilUtc.Ticks},
                    {"attempts", item.Value.Attempts}
                }
            Next
            Dim root As New JObject() From {
                {"version", 1},
                {"sessions", sessions}
            }
            Directory.CreateDirectory(Path.GetDirectoryName(_path))
            ' Writes to a unique temporary file first, so the target is only overwritten after the
            ' full JSON has been written.
            Dim temp = _path & "." & Guid.NewGuid().ToString("N") & ".tmp"
            File.WriteAllText(temp, root.ToString(Newtonsoft.Json.Formatting.None), New UTF8Encoding(False))
            File.Copy(temp, _path, True)
            File.Delete(temp)
        Catch
        End Try
    End Sub
End Class

Friend NotInheritable Class SilaCloudBrokerAnswer

    Public Property Applicable As Boolean
    Public Property Status As Integer
    Public Property Code As String = String.Empty
    Public Property Body As JObject
    Public Property Reason As String = String.Empty

End Class
