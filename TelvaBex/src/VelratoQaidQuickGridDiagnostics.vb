' Appends one pipe-separated line per quick-grid event to a log under the user's local application
' data folder. Each line holds the UTC time in round-trip format, event name, operation ID without
' dashes, header ID, line ID, entry state, reason code and elapsed milliseconds. Any failure, from
' creating the folder to writing, is swallowed so logging cannot interrupt the caller.
Imports System.Globalization
Imports System.IO

Friend NotInheritable Class VelratoQaidQuickGridDiagnostics
    Private Shared ReadOnly SyncRoot As New Object

    Private Sub New()
    End Sub

    Public Shared Sub Write(eventName As String, operationID As Guid, qaidID As Long, idNumber As Long, state As VelratoQaidEntryState, reasonCode As String, elapsedMilliseconds As Long)
        Try
            Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "Logs")
            Directory.CreateDirectory(folder)
            Dim content = String.Join("|", {
                DateTime.UtcNow.ToString("O", CultureInfo.InvariantCulture),
                SafeToken(eventName),
                operationID.ToString("N"),
                qaidID.ToString(CultureInfo.InvariantCulture),
                idNumber.ToString(CultureInfo.InvariantCulture),
                state.ToString(),
                SafeToken(reasonCode),
                elapsedMilliseconds.ToString(CultureInfo.InvariantCulture)
            })
            ' The lock serialises appends within this process, so lines from concurrent calls
            ' don't interleave.
            SyncLock SyncRoot
                File.AppendAllText(Path.Combine(folder, "qaid-quick-grid.log"), content & Environment.NewLine)
            End SyncLock
        Catch
        End Try
    End Sub

    Private Shared Function SafeToken(value As String) As String
        ' Pipes become underscores and line breaks become spaces, so a token can't split a field
        ' or a record. The result is capped at 80 characters.
        Dim result = If(value, "").Replace("|", "_").Replace(vbCr, " ").Replace(vbLf, " ").Trim()
        If result.Length > 80 Then result = result.Substring(0, 80)
        Return result
    End Function
End Class
