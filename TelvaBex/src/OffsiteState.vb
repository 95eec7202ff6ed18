' Keeps the offsite backup's attempt and success record as JSON, in the user's local application
' data folder or at PathOverride when set. Load gives a fresh default state when the file is
' missing or unreadable, and Save drops write errors silently.
Imports System.IO
Imports Newtonsoft.Json

''' <summary>حالة النسخة الاحتياطية الخارجية (اليوم كام محاولة/نجاح وآخر مرة).</summary>
Public NotInheritable Class OffsiteState
    Public Property LastSuccessUtc As DateTime?
    Public Property LastAttemptUtc As DateTime?
    Public Property AttemptsToday As Integer
    Public Property LastDatabases As Integer

    Friend Shared PathOverride As String

    Private Shared ReadOnly Property FilePath As String
        Get
            ' Read on every access, so setting a non-empty override redirects both Load and Save.
            If Not String.IsNullOrEmpty(PathOverride) Then Return PathOverride
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                    "TelvaBex", "Cloud", "offsite-backup.json")
        End Get
    End Property

    Public Shared Function Load() As OffsiteState
        Try
            ' Deserializing the text "null" yields Nothing, hence the fallback.
            If File.Exists(FilePath) Then Return If(JsonConvert.DeserializeObject(Of OffsiteState)(File.ReadAllText(FilePath)),
                                                    New OffsiteState())
        Catch
        End Try
        Return New OffsiteState()
    End Function

    Public Sub Save()
        Try
            ' WriteAllText fails when the folder is missing.
            Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
            File.WriteAllText(FilePath, JsonConvert.SerializeObject(Me))
        Catch
        End Try
    End Sub
End Class
