' Pulls due desktop-origin requests from the company database and hands each due device to the
' offline sync processor, either once on demand or in a background loop every minute. StartService
' starts a long-running task that calls Tick. Tick checks that this is a company database with the
' branch mailbox on and an unreleased desktop device, then calls PumpOnce. PumpOnce lists due
' devices through DueDevices and processes them in turn. The gate lock guards the loop's
' cancellation source, task and scope, while LastState carries a readable status for each cycle.
' ImportWorkFile is separate and turns any failed import into a refused result.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' نتيجة دورة سحب واحدة من صندوق الفرع.
''' </summary>
Public NotInheritable Class SilaBranchInboxPumpResult
    ''' <summary>
    ''' Starts as "nothing", so a result returned before any device is processed reports no work.
    ''' </summary>
    Public Property Status As String = "nothing"
    ''' <summary>
    ''' Counts every due device ID returned, including IDs later skipped by the format check.
    ''' </summary>
    Public Property Devices As Integer
    Public Property Processed As Integer
End Class

''' <summary>
''' نواة استقبال الفرع: تسحب الطلبات المستحقة من سحابة الفرع وتعالجها لكل جهاز.
''' </summary>
Public NotInheritable Class SilaBranchInboxHost
    ''' <summary>
    ''' The loop waits 60 × 1000 = 60000 ms between cycles.
    ''' </summary>
    Private Const EverySeconds As Integer = 60
    Private Shared ReadOnly gate As New Object()
    Private Shared cancellation As Threading.CancellationTokenSource
    Private Shared running As Task
    ''' <summary>
    ''' Holds the connection string of the active loop. StopService resets it to empty, so a later
    ''' StartService with the same string starts a new loop.
    ''' </summary>
    Private Shared scope As String = ""

    Public Shared Property LastState As String = "stopped"

    Private Sub New()
    End Sub

    ''' <summary>يستورد ملف عملٍ في خطوة واحدة.</summary>
    Public Shared Function ImportWorkFile(companyConnectionString As String,
                                          path As String) As SilaOfflineFileImportResult
        Try

            Return VelratoOfflineFileSync.ImportAsService(companyConnectionString, path, Nothing)

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Any exception except OutOfMemoryException becomes a refused result with code
            ' import_failed, so callers never see the exception itself.
            Return New SilaOfflineFileImportResult With {.Status = "refused", .Code = "import_failed"}
        End Try
    End Function

    ''' <summary>
    ''' دورة واحدة للمسارات الخلفية. تسحب صندوق الرفع الحال لكل جهاز مكتبي وتعالجه.
    ''' </summary>
    Public Shared Function PumpOnce(companyConnectionString As String) As SilaBranchInboxPumpResult
        Dim result As New SilaBranchInboxPumpResult()
        Try

            ' An empty connection string, or a calling thread whose context is a Windows Forms
            ' context, returns "error" before any blocking database work.
            If String.IsNullOrWhiteSpace(companyConnectionString) OrElse TypeOf Threading.SynchronizationContext.Current Is Windows.Forms.WindowsFormsSynchronizationContext Then
                result.Status = "error"
                Return result
            End If

            Dim devices = DueDevices(companyConnectionString)
            result.Devices = devices.Count

            For Each device In devices
                ' Only IDs of two or three digits are processed. For example, "07" and "123" pass,
                ' while "7" and "1234" are skipped silently.
                If Not Regex.IsMatch(device, "^[0-9]{2,3}$") Then Continue For

                Dim step1 = VelratoOfflineSync.ProcessDeviceIfNoWorker(companyConnectionString, device, Nothing)
                Trace.WriteLine("SILA_BRANCH_INBOX_RELAY device=" & device & " status=" &
                                step1.Status & " processed=" & step1.Processed.ToString(CultureInfo.InvariantCulture))
                result.Processed += step1.Processed

                ' "waiting" and "lease_lost" end the whole pump as "waiting". Later devices wait
                ' for the next cycle, and Processed keeps the counts already added. "off",
                ' "notready" and "not_provisioned" are returned as they are. Any other status
                ' moves on to the next device.
                Select Case step1.Status
                    Case "waiting", "lease_lost"
                        result.Status = "waiting"
                        Return result
                    Case "off", "notready", "not_provisioned"
                        result.Status = step1.Status
                        Return result
                End Select
            Next

            ' For example, two devices that processed 3 and 0 give Processed = 3 and "ok". If
            ' every device processed 0, the result is "nothing".
            result.Status = If(result.Processed > 0, "ok", "nothing")

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("SILA_BRANCH_INBOX_RELAY " & ex.GetType().Name)
            ' Devices and Processed keep whatever partial values they had reached before the
            ' failure.
            result.Status = "error"
        End Try
        Return result
    End Function

    Private Shared Function DueDevices(cs As String) As List(Of String)
        Dim result As New List(Of String)

        Using connection As New SqlConnection(cs)
            connection.Open()
            ' If the table or either column is missing, no SELECT runs and the list comes back
            ' empty. Otherwise the query returns each distinct device with a pending desktop
            ' request whose NextAttemptUtc has passed in UTC, converted to text so that GetString
            ' can read it.
            Using command As New SqlCommand("IF OBJECT_ID(N'sila_web.Request', N'U') IS NOT NULL AND COL_LENGTH(N'sila_web.Request', N'Origin') IS NOT NULL AND COL_LENGTH(N'sila_web.Request', N'OfflineDevice') IS NOT NULL EXEC sys.sp_executesql N'SELECT DISTINCT CONVERT(nvarchar(10), OfflineDevice) FROM sila_web.Request WHERE State = ''pending'' AND Origin = ''desktop'' AND OfflineDevice IS NOT NULL AND NextAttemptUtc <= SYSUTCDATETIME()'",
connection)
                command.CommandTimeout = 15
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        ' Trimming removes padding, so the two- or three-digit check in PumpOnce
                        ' sees the bare ID.
                        If Not reader.IsDBNull(0) Then result.Add(reader.GetString(0).Trim())
                    End While
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>تشغيل الدورة الدورية.</summary>
    Public Shared Sub StartService(companyConnectionString As String)
        SyncLock gate
            If String.IsNullOrWhiteSpace(companyConnectionString) Then Return
            ' A call with the same connection string while the loop still runs changes nothing. A
            ' different string, or a loop that has finished, replaces the loop.
            If scope = companyConnectionString AndAlso running IsNot Nothing AndAlso Not running.IsCompleted Then Return
            If cancellation IsNot Nothing Then
                cancellation.Cancel()
                ' Disposing the old source while its task waits can raise ObjectDisposedException
                ' in that task, and the catch below ends that old loop.
                cancellation.Dispose()
            End If
            scope = companyConnectionString
            LastState = "started"
            cancellation = New Threading.CancellationTokenSource()
            Dim token = cancellation.Token
            ' Copied so the loop keeps the string it started with even after scope changes.
            Dim cs = companyConnectionString
            running = Task.Factory.StartNew(Sub()
                                                While Not token.IsCancellationRequested
                                                    Try
                                                        ' The first cycle runs at once, and each later cycle
                                                        ' runs after the wait.
                                                        Tick(cs)
                                                    Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                                                        LastState = "cycle failed: " & ex.GetType().Name
                                                    End Try
                                                    SyncLock gate
                                                        ' A stop during the cycle keeps the stopped state.
                                                        If token.IsCancellationRequested AndAlso scope = "" Then LastState = "stopped"
                                                    End SyncLock
                                                    Try
                                                        ' WaitOne returns True as soon as the token is
                                                        ' cancelled, which ends the loop without waiting the
                                                        ' full 60 seconds. A timeout returns False and
                                                        ' starts the next cycle.
                                                        If token.WaitHandle.WaitOne(EverySeconds * 1000) Then Exit While
                                                    Catch ex As ObjectDisposedException
                                                        Exit While
                                                    End Try
                                                End While
                                            End Sub, token, Threading.Tasks.TaskCreationOptions.LongRunning, Threading.Tasks.TaskScheduler.Default)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Cancels without waiting or disposing, so a cycle already in progress finishes before the
    ''' loop exits.
    ''' </summary>
    Public Shared Sub StopService()
        SyncLock gate
            scope = ""
            If cancellation IsNot Nothing Then cancellation.Cancel()
            LastState = "stopped"
        End SyncLock
    End Sub

    ''' <summary>
    ''' دورة واحدة للخدمة الخلفية: تشتغل على قاعدة الشركة الرئيسية فقط، وحين يكون صندوق
    ''' الفرع مفعّلاً وجهاز مكتبي مسجلاً. يعيد Nothing من دون عمل.
    ''' </summary>
    Public Shared Function Tick(companyConnectionString As String) As SilaBranchInboxPumpResult
        Try

            If String.IsNullOrWhiteSpace(companyConnectionString) Then Return Nothing
            If SilaBranchMode.IsBranchDatabase OrElse VelratoConnectionSettings.LocalCopyActive Then
                LastState = "not a company database"
                Return Nothing
            End If

            If Not SilaBranchMailboxSettings.Enabled(companyConnectionString) Then
                LastState = "mailbox off"
                Return Nothing
            End If

            If Not HasDesktopDevice(companyConnectionString) Then
                LastState = "no branch device"
                Return Nothing
            End If

            Dim pumped = PumpOnce(companyConnectionString)
            ' For example, "ok devices=2 processed=5".
            LastState = pumped.Status & " devices=" & pumped.Devices.ToString(CultureInfo.InvariantCulture) &
                        " processed=" & pumped.Processed.ToString(CultureInfo.InvariantCulture)
            Return pumped

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            LastState = "cycle failed: " & ex.GetType().Name
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' هل سُجل في هذه القاعدة جهاز مكتبي غير مُحرَّر.
    ''' </summary>
    Private Shared Function HasDesktopDevice(cs As String) As Boolean
        Try

            Using sqlConnection As New SqlConnection(cs)
                sqlConnection.Open()
                ' Returns 1 only when the table and both columns exist and a desktop device has
                ' Released equal to 0 or null. A missing schema returns 0.
                Using command As New SqlCommand("IF OBJECT_ID(N'sila_web.PosDevice', N'U') IS NOT NULL AND COL_LENGTH(N'sila_web.PosDevice', N'Kind') IS NOT NULL AND COL_LENGTH(N'sila_web.PosDevice', N'Released') IS NOT NULL EXEC sys.sp_executesql N'SELECT CASE WHEN EXISTS(SELECT 1 FROM sila_web.PosDevice WHERE Kind = ''desktop'' AND ISNULL(Released, 0) = 0) THEN 1 ELSE 0 END' ELSE SELECT 0",
sqlConnection)
                    command.CommandTimeout = 15
                    Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
                End Using
            End Using

        Catch ex As SqlException
            ' A SQL error reaches Tick, which records it as "cycle failed: SqlException". An
            ' InvalidOperationException instead reads as no device, so Tick reports "no branch
            ' device".
            Throw
        Catch ex As InvalidOperationException
            Return False
        End Try
    End Function

End Class
