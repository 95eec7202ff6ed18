' Drains the current user's queue of archive indexing jobs in the background, one extraction step
' at a time. Start keeps at most one worker task per connection string, and RunWithRecoveryAsync
' restarts RunAsync after SQL errors. RunAsync waits until the user is idle, takes a database-wide
' app lock, claims one job under a 120-second lease and hands it to ProcessJobAsync.
' ProcessJobAsync materializes the revision, checks its SHA-256, and has ExtractAsync run an
' external worker process that returns text parts as JSON. The parts and the new job state are
' written in one serializable transaction, guarded by the owner token so that a job whose lease
' was lost is left alone.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json

Public NotInheritable Class SilaArchiveIndexRuntime
    ''' <summary>
    ''' Matches the Win32 LASTINPUTINFO layout. Size must hold the structure's size before the call,
    ''' and Tick receives the tick count of the last keyboard or mouse input.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure LastInput
        Public Size As UInteger
        Public Tick As UInteger
    End Structure

    <DllImport("user32.dll", EntryPoint:="GetLastInputInfo")>
    Private Shared Function GetLastInputInfo(ByRef input As LastInput) As Boolean
    End Function

    ''' <summary>
    ''' Set once, under the running lock, so the ApplicationExit handler is attached only a single
    ''' time however many stores are started.
    ''' </summary>
    Private Shared hooked As Boolean
    ''' <summary>
    ''' One worker task per connection string, compared ordinally, so a second Start for the same
    ''' database does nothing while the first task is still running. Always accessed inside SyncLock
    ''' on this dictionary.
    ''' </summary>
    Private Shared ReadOnly running As New Dictionary(Of String, Task)(StringComparer.Ordinal)
    ''' <summary>
    ''' Every worker shares this token, so cancelling it on application exit stops all loops and
    ''' pending delays.
    ''' </summary>
    Private Shared ReadOnly shutdown As New CancellationTokenSource()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the milliseconds since the last user input, or 0 when the call fails, which callers
    ''' treat as the user being active. Both tick values are 32-bit and wrap, so the difference is
    ''' taken modulo 2^32. For example, a masked TickCount of 5 and a Tick of 4294967290 give (5 -
    ''' 4294967290 + 4294967296) mod 4294967296 = 11.
    ''' </summary>
    Private Shared Function IdleMilliseconds() As Long
        Dim input As New LastInput() With {.Size = CUInt(Marshal.SizeOf(GetType(LastInput)))}
        If Not GetLastInputInfo(input) Then Return 0
        Return ((Environment.TickCount And &HFFFFFFFFL) - input.Tick + &H100000000L) Mod &H100000000L
    End Function

    Public Shared Sub Start(ByVal store As VelratoArchiveCenterStore)
        If store Is Nothing Then Return
        SyncLock running
            If Not hooked Then
                AddHandler Application.ApplicationExit, Sub() shutdown.Cancel()
                hooked = True
            End If
            Dim existing As Task = Nothing
            ' A completed or faulted task for the same connection string is replaced. Only one
            ' that is still running blocks a new start.
            If running.TryGetValue(store.ConnectionString, existing) AndAlso Not existing.IsCompleted Then Return
            ' Task.Run with an async lambda unwraps to the inner task, so the stored task tracks
            ' the whole recovery loop.
            running(store.ConnectionString) = Task.Run(Function() RunWithRecoveryAsync(store, shutdown.Token))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Restarts the worker only when this user already has Queued or Running jobs. The OBJECT_ID
    ''' guard makes the query return nothing while the job table does not exist. Any exception,
    ''' including one from a null store, is swallowed.
    ''' </summary>
    Public Shared Sub ResumeRequested(ByVal store As VelratoArchiveCenterStore)
        Try
            Using connection = store.OpenConnection()
                Using command As New SqlClient.SqlCommand(
                    "IF OBJECT_ID('dbo.TblArchiveIndexJob','U') IS NOT NULL SELECT TOP(1) 1 FROM dbo.TblArchiveIndexJob WHERE RequestedBy=@user AND State IN(N'Queued',N'Running')", connection)
                    command.Parameters.AddWithValue("@user", store.UserID)
                    If command.ExecuteScalar() IsNot Nothing Then Start(store)
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Hands a job back with a state and error text, clearing its owner and lease. The OwnerToken
    ''' and Running conditions make this a no-op if another worker has taken the job over. Errors
    ''' are swallowed so that a failure path cannot throw again.
    ''' </summary>
    Private Shared Sub SetFailure(ByVal c As SqlClient.SqlConnection, ByVal job As Guid, ByVal owner As Guid, ByVal state As String, ByVal errorText As String)
        Try
            Using command = VelratoArchiveSql.ArchiveCommand(c, Nothing,
                "UPDATE dbo.TblArchiveIndexJob SET State=@state,Error=@error,OwnerToken=NULL,LeaseUntil=NULL,UpdatedAt=SYSUTCDATETIME() WHERE JobID=@job AND OwnerToken=@owner AND State=N'Running'",
                "@state", state, "@error", errorText, "@job", job, "@owner", owner)
                command.ExecuteNonQuery()
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Loops until no Queued or Running job remains for the user, or until cancellation. SQL
    ''' exceptions are rethrown so RunWithRecoveryAsync can retry. Cancellation and every other
    ''' exception end the run quietly.
    ''' </summary>
    Private Shared Async Function RunAsync(ByVal store As VelratoArchiveCenterStore, ByVal cancel As CancellationToken, Optional ByVal requireIdle As Boolean = True) As Task
        Try
            Using connection = store.OpenConnection()
                ' Without full-text support the run exits without touching any job.
                If Not SilaArchiveCenterSchema.FullTextAvailable(connection) Then Return
                Do
                    Dim claimed As DataRow
                    Dim claimHeld As Boolean
                    cancel.ThrowIfCancellationRequested()
                    store.Principal(connection, Nothing)
                    Using requested = VelratoArchiveSql.ArchiveCommand(connection, Nothing,
                        "SELECT TOP(1) 1 FROM dbo.TblArchiveIndexJob WHERE RequestedBy=@user AND State IN(N'Queued',N'Running')", "@user", store.UserID)
                        ' The loop ends once nothing is pending. Later work needs a new Start or
                        ' ResumeRequested.
                        If requested.ExecuteScalar() Is Nothing Then Exit Do
                    End Using
                    ' Waits, polling every second, until there has been no input for 15 seconds.
                    ' Cancellation during the delay throws out of RunAsync.
                    Do While requireIdle AndAlso IdleMilliseconds() < 15000L
                        Await Task.Delay(1000, cancel).ConfigureAwait(False)
                        store.Principal(connection, Nothing)
                    Loop

                    ' With a zero timeout sp_getapplock returns at once: 0 or 1 means the lock was
                    ' granted, and a negative value means another session holds it. Because the
                    ' resource name is fixed, only one session per database indexes at a time. A
                    ' session-owned lock outlives transactions, so the Finally block must release
                    ' it.
                    Using worker As New SqlClient.SqlCommand(
                        "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'Sila:ArchiveIndexWorker',@LockMode='Exclusive',@LockOwner='Session',@LockTimeout=0; SELECT @r", connection)
                        claimHeld = Convert.ToInt32(worker.ExecuteScalar()) >= 0
                    End Using
                    ' If another session holds the lock, try again after 5 seconds.
                    If Not claimHeld Then
                        Await Task.Delay(5000, cancel).ConfigureAwait(False)
                        Continue Do
                    End If
                    claimed = Nothing

                    Try
                        Dim owner As Guid = Guid.NewGuid()
                        ' UPDLOCK with READPAST skips rows that other claimers have locked. A
                        ' Running job whose lease has expired can be reclaimed along with Queued
                        ' ones. Jobs are ordered by highest Priority first, then oldest
                        ' RequestedAt.
                        Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                            Dim claimTable = VelratoArchiveSql.ArchiveTable(connection, transaction,
                                "SELECT TOP(1) * FROM dbo.TblArchiveIndexJob WITH(UPDLOCK,READPAST) WHERE RequestedBy=@user AND (State=N'Queued' OR (State=N'Running' AND LeaseUntil<SYSUTCDATETIME())) ORDER BY Priority DESC,RequestedAt", "@user", store.UserID)
                            If claimTable.Rows.Count > 0 Then
                                claimed = claimTable.Rows(0)
                                ' The fresh owner token and 120-second lease mark the job as this
                                ' worker's. Every later write in ProcessJobAsync requires this
                                ' token.
                                Using update = VelratoArchiveSql.ArchiveCommand(connection, transaction,
                                    "UPDATE dbo.TblArchiveIndexJob SET State=N'Running',OwnerToken=@owner,LeaseUntil=DATEADD(second,120,SYSUTCDATETIME()),UpdatedAt=SYSUTCDATETIME() WHERE JobID=@job",
                                    "@owner", owner, "@job", claimed("JobID"))
                                    update.ExecuteNonQuery()
                                End Using
                            End If
                            transaction.Commit()
                        End Using
                        ' The job is processed on a separate connection from the index scope,
                        ' while the app lock stays held on this connection.
                        If claimed IsNot Nothing Then
                            Using indexScope = store.CreateIndexScope()
                                Using leased = indexScope.Store.OpenConnection()
                                    Await ProcessJobAsync(indexScope.Store, leased, claimed, owner, cancel, requireIdle).ConfigureAwait(False)
                                End Using
                            End Using
                        End If
                    Finally
                        ' The release runs only while the connection is open. A session-owned lock
                        ' ends with its session anyway.
                        If connection.State = ConnectionState.Open Then
                            Using release As New SqlClient.SqlCommand("EXEC sys.sp_releaseapplock @Resource=N'Sila:ArchiveIndexWorker',@LockOwner='Session'", connection)
                                release.ExecuteNonQuery()
                            End Using
                        End If
                    End Try
                    ' After a claim the loop goes straight to the next step. When nothing was
                    ' claimable, for example because every job is still leased, it waits 5
                    ' seconds.
                    If claimed IsNot Nothing Then Continue Do
                    Await Task.Delay(5000, cancel).ConfigureAwait(False)
                Loop
            End Using
        Catch ex As OperationCanceledException
        Catch ex As SqlClient.SqlException
            Throw
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Performs one extraction step, at the job's NextPart position, and then returns the job as
    ''' Queued, Ready, Partial or Unsupported. A long document therefore takes several passes of
    ''' RunAsync's loop.
    ''' </summary>
    Private Shared Async Function ProcessJobAsync(ByVal store As VelratoArchiveCenterStore, ByVal lease As SqlClient.SqlConnection, ByVal job As DataRow, ByVal owner As Guid, ByVal cancel As CancellationToken, ByVal requireIdle As Boolean) As Task
        Dim jobID As Guid = CType(job("JobID"), Guid)
        Try
            Dim reference As New VelratoArchiveFileRef() With {.Storage = CType(job("StorageKind"), SilaArchiveStorageKind), .FileID = CLng(job("FileID")), .RevisionID = CType(job("RevisionID"), Guid)}
            reference = store.ReadFile(reference, SilaArchiveFolderRights.Edit)
            Using staging As New SilaArchiveStaging()
                Dim path As String = store.Materialize(reference, staging, False)
                Dim hash As Byte()
                Using checker = SHA256.Create(), stream = File.OpenRead(path)
                    hash = checker.ComputeHash(stream)
                End Using
                ' The first pass records the hash, and later passes fail the job if the content
                ' differs, so parts extracted from different content are never mixed.
                If Not job.IsNull("ContentHash") AndAlso Not hash.SequenceEqual(CType(job("ContentHash"), Byte())) Then Throw New IOException("تغير محتوى الإصدار؛ ألغِ الطلب وأعد تجهيزه.")
                Dim nextPart As Integer = CType(job("NextPart"), Integer)
                ' The hash is stored only while this worker still owns the job.
                Using h = VelratoArchiveSql.ArchiveCommand(lease, Nothing, "UPDATE dbo.TblArchiveIndexJob SET ContentHash=@hash WHERE JobID=@job AND OwnerToken=@owner", "@hash", hash, "@job", jobID, "@owner", owner)
                    h.ExecuteNonQuery()
                End Using
                ' When the user becomes active, ExtractAsync throws OperationCanceledException,
                ' which is handled below by requeuing the job.
                Dim response = Await ExtractAsync(path, nextPart, cancel, requireIdle).ConfigureAwait(False)
                If response.Error.Length > 0 Then Throw New IOException(response.Error)

                ' Serializable isolation with UPDLOCK,HOLDLOCK keeps the file row and the job row
                ' locked from their checks until the commit, so a deletion or a lease takeover
                ' cannot slip in between.
                Using transaction = lease.BeginTransaction(IsolationLevel.Serializable)
                    store.AuthorizeScope(lease, transaction, reference, "Edit")
                    ' The table name comes from a fixed pair, so the concatenated SQL only ever
                    ' names one of these two tables.
                    Dim table As String = If(reference.Storage = SilaArchiveStorageKind.General, "dbo.TblGeneralArchiveFile", "dbo.TblScanner")
                    Using current = VelratoArchiveSql.ArchiveCommand(lease, transaction,
                        "SELECT COUNT(*) FROM " & table & " WITH(UPDLOCK,HOLDLOCK) WHERE IDNumber=@file AND ISNULL(Del,0)=0", "@file", reference.FileID)
                        ' The file must exist exactly once and not be deleted. A null Del counts
                        ' as 0.
                        If Convert.ToInt32(current.ExecuteScalar()) <> 1 Then Throw New IOException("الملف لم يعد متاحًا.")
                    End Using

                    Using currentJob = VelratoArchiveSql.ArchiveCommand(lease, transaction,
                        "SELECT COUNT(*) FROM dbo.TblArchiveIndexJob WITH(UPDLOCK,HOLDLOCK) WHERE JobID=@job AND OwnerToken=@owner AND State=N'Running' AND LeaseUntil>SYSUTCDATETIME()", "@job", jobID, "@owner", owner)
                        ' If the lease expired or was taken over, the return discards the
                        ' extracted parts. The transaction is disposed without a commit and rolls
                        ' back.
                        If Convert.ToInt32(currentJob.ExecuteScalar()) <> 1 Then Return
                    End Using
                    ' Each position is deleted and then inserted, so re-running a step replaces
                    ' its earlier rows rather than duplicating them.
                    For Each part In response.Parts
                        Using save = VelratoArchiveSql.ArchiveCommand(lease, transaction,
                            "DELETE dbo.TblArchiveSearchPart WHERE JobID=@job AND Position=@position; INSERT dbo.TblArchiveSearchPart(JobID,Position,Location,OriginalText,SearchText,IsOcr,Confidence) VALUES(@job,@position,@location,@text,@normalized,@ocr,@confidence)",
                            "@job", jobID, "@position", part.Position, "@location", part.Location, "@text", part.Text,
                            "@normalized", VelratoArchiveSearchText.Normalize(part.Text), "@ocr", part.IsOcr, "@confidence", part.Confidence)
                            save.ExecuteNonQuery()
                        End Using
                    Next

                    ' Unsupported wins. If the response is not Done, the job goes back to Queued
                    ' for the next part. When Done, the state is Partial if this response was
                    ' partial or the job already has error text, and Ready otherwise. For example,
                    ' Done=True, Partial=False and an empty Error give Ready.
                    Dim state As String = If(response.Unsupported, "Unsupported", If(response.Done, If(response.Partial OrElse VelratoArchiveSql.ArchiveString(job, "Error").Length > 0, "Partial", "Ready"), "Queued"))
                    ' NextPart advances by one whatever the state. Error is overwritten only when
                    ' this response was partial; otherwise the existing text is kept.
                    Using done = VelratoArchiveSql.ArchiveCommand(lease, transaction,
                        "UPDATE dbo.TblArchiveIndexJob SET State=@state,NextPart=@next,OwnerToken=NULL,LeaseUntil=NULL,EngineVersion=@engine,Error=CASE WHEN @partial=1 THEN N'بلغ بعض المحتوى حد الجزء؛ نتيجة جزئية.' ELSE Error END,UpdatedAt=SYSUTCDATETIME() WHERE JobID=@job AND OwnerToken=@owner",
                        "@state", state, "@next", nextPart + 1, "@engine", response.EngineVersion, "@partial", response.Partial, "@job", jobID, "@owner", owner)
                        done.ExecuteNonQuery()
                    End Using
                    transaction.Commit()
                End Using
            End Using
        Catch ex As OperationCanceledException
            ' Both shutdown and user activity requeue the job without an error. Only a real
            ' shutdown propagates, so after user activity RunAsync continues and waits for idle
            ' again.
            SetFailure(lease, jobID, owner, "Queued", "")
            If cancel.IsCancellationRequested Then Throw
        Catch ex As UnauthorizedAccessException
            ' The job is requeued and the exception propagates. RunAsync's general Catch then ends
            ' the run.
            SetFailure(lease, jobID, owner, "Queued", "")
            Throw
        Catch ex As Exception
            Dim text As String = ex.Message
            ' The message is cut to 900 characters before it is stored.
            If text.Length > 900 Then text = text.Substring(0, 900)
            SetFailure(lease, jobID, owner, "Failed", text)
        End Try
    End Function

    ''' <summary>
    ''' Shape of the JSON that the worker writes to standard output. Properties are filled by name
    ''' during deserialization.
    ''' </summary>
    Public Class ExtractionResponse
        Public Property Done As Boolean
        Public Property Unsupported As Boolean
        Public Property [Partial] As Boolean
        Public Property [Error] As String = ""
        Public Property EngineVersion As String = ""
        Public Property Parts As New List(Of VelratoArchiveTextPart)
    End Class

    ''' <summary>
    ''' Runs the external worker for one part position. The input is a single JSON line on stdin
    ''' with the path, position, tessdata folder and parent process id. EscapeNonAscii keeps that
    ''' line pure ASCII.
    ''' </summary>
    Public Shared Async Function ExtractAsync(ByVal path As String, ByVal position As Integer, ByVal cancel As CancellationToken, Optional ByVal requireIdle As Boolean = True) As Task(Of ExtractionResponse)
        Dim baseDirectory As String = AppDomain.CurrentDomain.BaseDirectory
        Dim worker As String = IO.Path.Combine(baseDirectory, "SilaArchiveWorker.exe")
        If Not File.Exists(worker) Then Throw New FileNotFoundException("عامل تجهيز البحث غير مثبت؛ أعد تثبيت حزمة سيلا.")
        Dim info As New ProcessStartInfo(worker) With {.UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True, .StandardOutputEncoding = Encoding.UTF8, .StandardErrorEncoding = Encoding.UTF8}
        Using workerProcess As New Process() With {.StartInfo = info}
            workerProcess.Start()
            workerProcess.StandardInput.WriteLine(JsonConvert.SerializeObject(New With {
                .Path = path,
                .Position = position,
                .TessData = IO.Path.Combine(baseDirectory, "tessdata"),
                .Parent = Process.GetCurrentProcess().Id
            }, New JsonSerializerSettings() With {.StringEscapeHandling = StringEscapeHandling.EscapeNonAscii}))
            ' Closing stdin tells the worker that its input is complete.
            workerProcess.StandardInput.Close()
            ' Both pipes are drained concurrently from the start so the child cannot stall on a
            ' full pipe. Standard error is read and discarded.
            Dim output As Task(Of String) = ReadBoundedAsync(workerProcess.StandardOutput, 8 * 1024 * 1024)
            Dim [error] As Task(Of String) = ReadBoundedAsync(workerProcess.StandardError, 64 * 1024, True)
            Dim watch = Stopwatch.StartNew()
            Try
                ' Polls every 400 ms. It throws on cancellation, on a faulted stdout read (over 8
                ' MiB), on user input within the last second, after 95 seconds, or when private
                ' memory exceeds 768 MiB. Every throw reaches the Finally block, which kills the
                ' child.
                Do Until workerProcess.HasExited
                    cancel.ThrowIfCancellationRequested()
                    If output.IsFaulted Then Await output.ConfigureAwait(False)
                    If requireIdle AndAlso IdleMilliseconds() < 1000 Then Throw New OperationCanceledException("استؤنف نشاط المستخدم.")
                    workerProcess.Refresh()
                    If watch.Elapsed.TotalSeconds > 95 OrElse workerProcess.PrivateMemorySize64 > 768 * 1024 * 1024 Then Throw New IOException("تجاوزت الصفحة حد الوقت أو الذاكرة؛ يمكن إعادة المحاولة.")
                    Await Task.Delay(400, cancel).ConfigureAwait(False)
                Loop
                Dim json = Await output.ConfigureAwait(False)
                Await [error].ConfigureAwait(False)
                ' A nonzero exit code or empty output counts as failure.
                If workerProcess.ExitCode <> 0 OrElse json.Length = 0 Then Throw New IOException("تعذر تجهيز هذا الجزء داخل العامل المستقل.")
                If json.Length > 8 * 1024 * 1024 Then Throw New IOException("حجم النص في الجزء تجاوز الحد المسموح.")
                Return JsonConvert.DeserializeObject(Of ExtractionResponse)(json)
            Finally
                ' The child is killed, and the code waits up to 3 seconds for it to exit.
                If Not workerProcess.HasExited Then
                    workerProcess.Kill()
                    workerProcess.WaitForExit(3000)
                End If
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Reads 4096-character chunks until the end of the stream. It throws as soon as the
    ''' accumulated text would exceed maximum, which is counted in characters. With discard set, it
    ''' keeps draining the stream but returns an empty string.
    ''' </summary>
    Private Shared Async Function ReadBoundedAsync(ByVal reader As StreamReader, ByVal maximum As Integer, Optional ByVal discard As Boolean = False) As Task(Of String)
        Dim buffer(4095) As Char
        Dim result As New StringBuilder()
        Do
            Dim count As Integer = Await reader.ReadAsync(buffer, 0, buffer.Length).ConfigureAwait(False)
            If count = 0 Then Return result.ToString()
            If discard Then Continue Do
            If result.Length + count > maximum Then Throw New IOException("تجاوز نص الجزء حد المعالجة الآمن.")
            result.Append(buffer, 0, count)
        Loop
    End Function

    ''' <summary>
    ''' A SQL error restarts RunAsync after 10 seconds, while a normal finish or cancellation ends
    ''' the loop. A cancellation during the 10-second wait ends the task as cancelled.
    ''' </summary>
    Private Shared Async Function RunWithRecoveryAsync(ByVal store As VelratoArchiveCenterStore, ByVal cancel As CancellationToken) As Task
        Do
            Try
                Await RunAsync(store, cancel, True).ConfigureAwait(False)
                Exit Do
            Catch ex As SqlException
            Catch ex As OperationCanceledException
                Exit Do
            End Try
            If cancel.IsCancellationRequested Then Exit Do
            Await Task.Delay(10000, cancel).ConfigureAwait(False)
        Loop
    End Function
End Class
