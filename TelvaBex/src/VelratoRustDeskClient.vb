''' <summary>
''' Reads this machine's RustDesk id for the support workflow. Only the approved rustdesk.exe that
''' SilaRustDeskExecutableResolver accepts is run; without it the id is empty.
''' </summary>
Public NotInheritable Class VelratoRustDeskClient
    Implements ISilaRustDeskClient

    Private ReadOnly _executablePath As String
    Private ReadOnly _runner As IZaldaTorProcessRunner

    Private Sub New(executablePath As String, runner As IZaldaTorProcessRunner)
        _executablePath = executablePath
        _runner = runner
    End Sub

    Public Shared Function CreateApproved(applicationDirectory As String, runner As IZaldaTorProcessRunner) As VelratoRustDeskClient
        Dim resolved = New SilaRustDeskExecutableResolver(applicationDirectory).Resolve()
        Return New VelratoRustDeskClient(If(resolved.IsAvailable, resolved.ExecutablePath, String.Empty), runner)
    End Function

    ''' <summary>The digits RustDesk prints for --get-id; empty when it is missing, times out or prints none.</summary>
    Public Function TryGetId(timeout As TimeSpan) As String Implements ISilaRustDeskClient.TryGetId
        If String.IsNullOrEmpty(_executablePath) OrElse _runner Is Nothing Then Return String.Empty
        Return New String(If(_runner.Execute(_executablePath, "--get-id", timeout), String.Empty).Where(AddressOf Char.IsDigit).ToArray())
    End Function
End Class
