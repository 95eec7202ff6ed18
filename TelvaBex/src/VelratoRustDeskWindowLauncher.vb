' Starts the RustDesk executable found by a resolver as a normal window and reports success as a
' Boolean. The two-argument constructor lets the resolver and the process-start action be
' supplied, while the directory constructor uses the real resolver and StartWindow.
Imports System.Diagnostics
Imports System.IO

Public NotInheritable Class VelratoRustDeskWindowLauncher
    Private ReadOnly _resolver As ISilaRustDeskExecutableResolver

    Private ReadOnly _start As Action(Of ProcessStartInfo)

    Public Sub New(applicationDirectory As String)
        Me.New(New SilaRustDeskExecutableResolver(applicationDirectory), AddressOf StartWindow)
    End Sub

    Public Sub New(resolver As ISilaRustDeskExecutableResolver, start As Action(Of ProcessStartInfo))
        If resolver Is Nothing Then Throw New ArgumentNullException("resolver")
        If start Is Nothing Then Throw New ArgumentNullException("start")
        Me._resolver = resolver
        Me._start = start
    End Sub

    ''' <summary>
    ''' Returns False when no executable is available or when resolving or starting throws. The
    ''' program starts with no arguments, without the shell, with its own folder as working
    ''' directory.
    ''' </summary>
    Public Function TryOpen() As Boolean
        Try
            Dim resolution As SilaRustDeskExecutableResult = Me._resolver.Resolve()
            If resolution Is Nothing OrElse Not resolution.IsAvailable Then Return False
            Me._start(New System.Diagnostics.ProcessStartInfo(resolution.ExecutablePath) With {.Arguments = System.String.Empty, .WorkingDirectory = System.IO.Path.GetDirectoryName(resolution.ExecutablePath), .UseShellExecute = False, .CreateNoWindow = False, .WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal})
            Return True
        Catch
            Return False
        End Try
    End Function

    Private Shared Sub StartWindow(startInfo As System.Diagnostics.ProcessStartInfo)
        ' The Process is disposed at once without waiting for it. A Nothing result throws, which
        ' TryOpen turns into False.
        Using process = System.Diagnostics.Process.Start(startInfo)

            If process Is Nothing Then Throw New InvalidOperationException("RustDesk did not start.")
        End Using
    End Sub

End Class
