Imports System.Threading

''' <summary>
''' One company host the supervisor runs: TelvaBex.exe started with the company switch, stopped
''' through the company's named stop event and killed only when it does not leave in time.
''' </summary>
Friend NotInheritable Class VelratoServiceChildProcess
    Implements IDisposable

    Private ReadOnly _process As Process
    Private ReadOnly _database As String

    Private Sub New(process As Process, database As String)
        _process = process
        _database = database
        ProcessId = process.Id
        StartedUtc = DateTime.UtcNow
    End Sub

    Public ReadOnly Property ProcessId As Integer
    Public ReadOnly Property StartedUtc As Date

    Public Shared Function Start(executable As String, database As String, flags As String, installRoot As String) As VelratoServiceChildProcess
        Dim arguments = VelratoServicePaths.ChildFlag & " """ & database & """" &
                        If(String.IsNullOrWhiteSpace(flags), String.Empty, " " & flags.Trim())
        Dim info As New ProcessStartInfo(executable, arguments) With {
            .UseShellExecute = False,
            .CreateNoWindow = True,
            .WorkingDirectory = installRoot
        }
        Return New VelratoServiceChildProcess(Process.Start(info), database)
    End Function

    Public ReadOnly Property IsAlive As Boolean
        Get
            Try
                Return Not _process.HasExited
            Catch
                Return False
            End Try
        End Get
    End Property

    ''' <summary>Nothing while the child runs or when its code cannot be read.</summary>
    Public ReadOnly Property ExitCode As Integer?
        Get
            Try
                If _process.HasExited Then Return _process.ExitCode
            Catch
            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Sets the company's stop event and waits for the child to leave; a child still running
    ''' after the timeout, or one that could not be signalled, is killed.
    ''' </summary>
    Public Sub StopGracefully(timeout As TimeSpan)
        Try
            If IsAlive AndAlso SignalStop() Then _process.WaitForExit(CInt(timeout.TotalMilliseconds))
            If IsAlive Then
                _process.Kill()
                _process.WaitForExit(5000)
            End If
        Catch ex As Exception
            VelratoServicePaths.WriteLog("service", "CHILD_STOP_FAILED " & _database & " " & ex.GetType().Name)
        Finally
            Dispose()
        End Try
    End Sub

    Private Function SignalStop() As Boolean
        Try
            Using stopEvent = EventWaitHandle.OpenExisting(VelratoServicePaths.StopEventName(_database))
                Return stopEvent.Set()
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _process.Dispose()
    End Sub
End Class
