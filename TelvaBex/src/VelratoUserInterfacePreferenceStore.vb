Imports System.IO
Imports System.Text
Imports Newtonsoft.Json

''' <summary>
''' Per-user view preferences of a module, kept as one JSON document in the user's local
''' application data folder. A broken file costs only the saved view, never data.
''' </summary>
Public NotInheritable Class VelratoUserInterfacePreferenceStore

    Private Shared ReadOnly SyncRoot As New Object()

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property StorePath As String
        Get
            Return Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                "TelvaBex", "ui-preferences.json")
        End Get
    End Property

    ''' <summary>Nothing when no preference was saved under this module, user, key and scope.</summary>
    Public Shared Function Load(moduleName As String, userNo As Long, key As String, isShared As Boolean) As VelratoWorkspaceViewPreference
        SyncLock SyncRoot
            Dim text As String = Nothing
            If Not ReadAll().TryGetValue(EntryKey(moduleName, userNo, key, isShared), text) OrElse String.IsNullOrEmpty(text) Then Return Nothing
            Try
                Return JsonConvert.DeserializeObject(Of VelratoWorkspaceViewPreference)(text)
            Catch ex As JsonException
                Return Nothing
            End Try
        End SyncLock
    End Function

    Public Shared Sub Save(moduleName As String, userNo As Long, key As String, isShared As Boolean, preference As VelratoWorkspaceViewPreference)
        Update(EntryKey(moduleName, userNo, key, isShared), JsonConvert.SerializeObject(preference))
    End Sub

    Public Shared Sub Clear(moduleName As String, userNo As Long, key As String, isShared As Boolean)
        Update(EntryKey(moduleName, userNo, key, isShared), Nothing)
    End Sub

    Private Shared Function EntryKey(moduleName As String, userNo As Long, key As String, isShared As Boolean) As String
        Return moduleName & "|" & userNo.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & key & "|" & If(isShared, "shared", "user")
    End Function

    ''' <summary>The file is re-read before each change so entries saved by other calls are kept.</summary>
    Private Shared Sub Update(entry As String, value As String)
        SyncLock SyncRoot
            Try
                Dim all = ReadAll()
                If value Is Nothing Then all.Remove(entry) Else all(entry) = value
                Directory.CreateDirectory(Path.GetDirectoryName(StorePath))
                File.WriteAllText(StorePath, JsonConvert.SerializeObject(all), Encoding.UTF8)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            End Try
        End SyncLock
    End Sub

    Private Shared Function ReadAll() As Dictionary(Of String, String)
        Try
            If File.Exists(StorePath) Then
                Dim all = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(File.ReadAllText(StorePath, Encoding.UTF8))
                If all IsNot Nothing Then Return all
            End If
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is JsonException
        End Try
        Return New Dictionary(Of String, String)(StringComparer.Ordinal)
    End Function

End Class
