Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json

''' <summary>
''' Persists per-user preferences for nursing-station screens:
''' last Eiada number per department and the notification
''' sound on/off setting.
'''
''' They are stored in a small JSON document in the per-user local app
''' data folder. All file IO is wrapped in Try/Catch: a broken preferences
''' file only costs convenience (an empty box, the default sound
''' setting), never data integrity.
''' </summary>
Public NotInheritable Class VelratoNursingStationPreferences

    ''' <summary>
    ''' Serializes each load-modify-save across threads in this process.
    ''' </summary>
    Private Shared ReadOnly SyncRoot As New Object()

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property StorePath As String
        Get
            Return Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                "TelvaBex", "nursing-station.json")
        End Get
    End Property

    ''' <summary>Last Eiada (Eiada_No) entered for a given department key; 0 if none.</summary>
    Public Shared Function ReadDepartment(ByVal key As String) As Long
        Dim parsed As Long
        ' A missing key yields "", which fails to parse; non-numeric or negative stored values
        ' also read as 0.
        If Long.TryParse(Read("dept:" & key), NumberStyles.Integer, CultureInfo.InvariantCulture, parsed) AndAlso parsed >= 0 Then
            Return parsed
        End If
        Return 0
    End Function

    Public Shared Sub WriteDepartment(ByVal key As String, ByVal eiadaNo As Long)
        ' Invariant culture matches the parse in ReadDepartment.
        Write("dept:" & key, eiadaNo.ToString(CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>Whether notification sounds are enabled for a given screen key (defaults on).</summary>
    Public Shared Function ReadSound(ByVal key As String) As Boolean
        ' Only an exact "0" turns sound off; a missing key or unreadable file reads as on.
        Return Read("sound:" & key) <> "0"
    End Function

    Public Shared Sub WriteSound(ByVal key As String, ByVal enabled As Boolean)
        Write("sound:" & key, If(enabled, "1", "0"))
    End Sub

    Private Shared Function Read(ByVal key As String) As String
        If String.IsNullOrWhiteSpace(key) Then Return ""
        SyncLock SyncRoot
            Dim value As String = Nothing
            ' A JSON null value reads as "".
            If Load().TryGetValue(key, value) Then Return If(value, "")
            Return ""
        End SyncLock
    End Function

    Private Shared Sub Write(ByVal key As String, ByVal value As String)
        If String.IsNullOrWhiteSpace(key) Then Return
        SyncLock SyncRoot
            Try
                ' The file is reloaded before every write so keys saved by other calls are kept;
                ' only the one key changes.
                Dim d = Load()
                d(key) = value
                Directory.CreateDirectory(Path.GetDirectoryName(StorePath))
                File.WriteAllText(StorePath, JsonConvert.SerializeObject(d, Formatting.None), Encoding.UTF8)
            Catch
                ' Non-fatal: convenience persistence only.
            End Try
        End SyncLock
    End Sub

    Private Shared Function Load() As Dictionary(Of String, String)
        Try
            If Not File.Exists(StorePath) Then Return New Dictionary(Of String, String)(StringComparer.Ordinal)
            ' A file containing only JSON null deserializes to Nothing, so it falls back to an
            ' empty dictionary like a missing file.
            Return If(JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(File.ReadAllText(StorePath, Encoding.UTF8)),
                      New Dictionary(Of String, String)(StringComparer.Ordinal))
        Catch
            Return New Dictionary(Of String, String)(StringComparer.Ordinal)
        End Try
    End Function

End Class
