' Appends one pipe-separated workflow event (UTC round-trip time, event name, header ID, reason
' code) to a log file in the same local Logs folder the quick-grid diagnostics use. Any failure is
' swallowed.
Imports System.Globalization
Imports System.IO

Friend NotInheritable Class VelratoQaidWorkflowDiagnostics
    Private Shared ReadOnly SyncRoot As New Object

    Private Sub New()
    End Sub

    Public Shared Sub Write(eventName As String, qaidID As Long, reasonCode As String)
        Try
            Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "Logs")
            Directory.CreateDirectory(folder)
            ' A negative header ID is written as 0.
            Dim entry = String.Join("|", {DateTime.UtcNow.ToString("O", CultureInfo.InvariantCulture), SafeToken(eventName), Math.Max(0, qaidID).ToString(CultureInfo.InvariantCulture), SafeToken(reasonCode)})
            ' The lock serialises appends within this process, so concurrent entries stay on
            ' separate lines.
            SyncLock SyncRoot
                File.AppendAllText(Path.Combine(folder, "qaid-workflow.log"), entry & Environment.NewLine)
            End SyncLock
        Catch
        End Try
    End Sub

    Private Shared Function SafeToken(value As String) As String
        ' Pipes and line breaks are replaced so fields stay separable, and the token is capped at
        ' 80 characters.
        Dim result = If(value, "").Replace("|", "_").Replace(vbCr, " ").Replace(vbLf, " ").Trim()
        If result.Length > 80 Then result = result.Substring(0, 80)
        Return result
    End Function
End Class
