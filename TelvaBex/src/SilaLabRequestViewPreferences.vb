' Stores per-user lab request view flags as one JSON object of string keys to booleans under local
' application data. The sound flag lives in the same file under a key prefixed with "sound:".
' Every read and write reloads the whole file inside one lock. Read failures fall back to true,
' and failed writes are silently dropped.
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json

Public NotInheritable Class SilaLabRequestViewPreferences
    Private Const SoundPrefix As String = "sound:"
    ''' <summary>
    ''' This lock serializes access only within this process.
    ''' </summary>
    Private Shared ReadOnly SyncRoot As New Object()

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property StorePath As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "lab-request-view.json")
        End Get
    End Property

    Public Shared Function CreateKey(connectionString As String, userId As Long) As String
        ' Key creation is delegated to another class's scheme, with 0 passed as its third
        ' argument.
        Return SilaInvoiceExpensePanelPreferences.CreateKey(connectionString, userId, 0)
    End Function

    Public Shared Function ReadGrouped(key As String) As Boolean
        Return ReadFlag(key, True)
    End Function

    Public Shared Sub WriteGrouped(key As String, grouped As Boolean)
        WriteFlag(key, grouped)
    End Sub

    Public Shared Function ReadSoundEnabled(key As String) As Boolean
        ' A blank key stays unprefixed so ReadFlag returns the default instead of reading a bare
        ' "sound:" entry.
        Return ReadFlag(If(String.IsNullOrWhiteSpace(key), key, SoundPrefix & key), True)
    End Function

    Public Shared Sub WriteSoundEnabled(key As String, enabled As Boolean)
        WriteFlag(If(String.IsNullOrWhiteSpace(key), key, SoundPrefix & key), enabled)
    End Sub

    Private Shared Function ReadFlag(key As String, defaultValue As Boolean) As Boolean
        If String.IsNullOrWhiteSpace(key) Then Return defaultValue
        SyncLock SyncRoot
            Dim values = Load()
            Dim value As Boolean
            ' A key that was never written reads as the default, which is true for both flags.
            Return If(values.TryGetValue(key, value), value, defaultValue)
        End SyncLock
    End Function

    Private Shared Sub WriteFlag(key As String, value As Boolean)
        If String.IsNullOrWhiteSpace(key) Then Return
        SyncLock SyncRoot
            Try
                Dim values = Load()
                ' This is a read-modify-write, so the rewrite keeps every other stored key.
                values(key) = value
                Directory.CreateDirectory(Path.GetDirectoryName(StorePath))
                ' Any IO or serialization error is swallowed, and the previous file content
                ' remains.
                File.WriteAllText(StorePath, JsonConvert.SerializeObject(values, Formatting.None), Encoding.UTF8)
            Catch
            End Try
        End SyncLock
    End Sub

    Private Shared Function Load() As Dictionary(Of String, Boolean)
        Try
            If Not File.Exists(StorePath) Then Return New Dictionary(Of String, Boolean)(StringComparer.Ordinal)
            ' A JSON null deserializes to Nothing and is replaced with an empty dictionary.
            ' Unreadable or malformed content falls to the Catch, which also returns an empty
            ' dictionary.
            Return If(JsonConvert.DeserializeObject(Of Dictionary(Of String, Boolean))(File.ReadAllText(StorePath, Encoding.UTF8)), New Dictionary(Of String, Boolean)(StringComparer.Ordinal))
        Catch
            Return New Dictionary(Of String, Boolean)(StringComparer.Ordinal)
        End Try
    End Function
End Class
