' Reads and writes a per-device entry-mode setting, stored as a text file under the user's local
' application data folder.
Imports System.IO

Friend NotInheritable Class VelratoQaidQuickGridMode
    Private Const QuickValue As String = "QuickGrid"

    Private Sub New()
    End Sub

    Public Shared Function Resolve() As VelratoQaidEntryMode
        Try
            Dim filePath = ModePath()
            ' The file content is trimmed and compared to the QuickGrid value without regard to
            ' case. A missing file or a read error is swallowed.
            If File.Exists(filePath) AndAlso String.Equals(File.ReadAllText(filePath).Trim(), QuickValue, StringComparison.OrdinalIgnoreCase) Then Return VelratoQaidEntryMode.QuickGrid
        Catch
        End Try
        Return VelratoQaidEntryMode.QuickGrid
    End Function

    Public Shared Sub EnableForThisDevice()
        WriteMode(QuickValue)
    End Sub

    ''' <summary>
    ''' Creates the folder first and overwrites any previous content. Unlike Resolve, errors here
    ''' reach the caller.
    ''' </summary>
    Private Shared Sub WriteMode(value As String)
        Dim filePath = ModePath()
        Directory.CreateDirectory(Path.GetDirectoryName(filePath))
        File.WriteAllText(filePath, value)
    End Sub

    Private Shared Function ModePath() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "qaid-entry-mode.txt")
    End Function
End Class
