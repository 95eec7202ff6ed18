' Tracks invoice postings that are still running in the background, in a process-wide in-memory
' list with one JSON trace file on disk per entry so that unfinished postings can be found after a
' restart. Register adds a pending entry and writes its trace. Complete then either drops a
' succeeded entry with its trace, or keeps a failed one until Acknowledge removes it. The queries
' filter by exact connection string. Every list access goes through Gate. Changed is posted only
' to the synchronization context captured by the first read of UiContext that finds one, so no
' events fire before that.
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json

''' <summary>
''' Holds invoice-approval state for THIS client instance.
''' </summary>
Public NotInheritable Class VelratoInvoiceApprovalLedger

    ''' <summary>
    ''' Never raised inline on the caller's thread; RaiseChanged posts it to the captured UI
    ''' context.
    ''' </summary>
    Public Shared Event Changed()

    ''' <summary>
    ''' Guards Entries, _ui and the state transitions made in Complete and Acknowledge.
    ''' </summary>
    Private Shared ReadOnly Gate As New Object()
    Private Shared ReadOnly Entries As New List(Of SilaInvoiceApprovalEntry)()
    ''' <summary>
    ''' Per-user local application data folder; holds one .json file per registered entry, named
    ''' from the entry Id.
    ''' </summary>
    Private Shared ReadOnly TraceFolder As String = Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
        "VelratoTechnology", "TelvaBex", "PendingApprovals")

    Private Shared _ui As Threading.SynchronizationContext
    Friend Shared ReadOnly Property UiContext As Threading.SynchronizationContext
        Get
            SyncLock Gate
                ' Captures the calling thread's context the first time one is available; if the
                ' caller has none, _ui stays Nothing and a later read tries again.
                If _ui Is Nothing Then _ui = Threading.SynchronizationContext.Current
                Return _ui
            End SyncLock
        End Get
    End Property

    Private Sub New()
    End Sub

#Region "تسجيل"

    Public Shared Function Register(connectionString As String, fatoraId As Long,
                                    sheet As Long, bookType As Long,
                                    documentNo As String, screenTitle As String,
                                    userNo As Long,
                                    postingTask As Threading.Tasks.Task(Of String),
                                    printRequested As Boolean) As SilaInvoiceApprovalEntry
        ' Registers nothing and returns Nothing when there is no task or the connection string is
        ' blank, so callers must handle a Nothing result.
        If postingTask Is Nothing OrElse String.IsNullOrWhiteSpace(connectionString) Then Return Nothing

        ' Server and database names are kept separately because the trace file stores no
        ' connection string, and ReadLeftovers matches by these names.
        Dim b As New SqlClient.SqlConnectionStringBuilder(connectionString)
        Dim entry As New SilaInvoiceApprovalEntry() With {
            .ConnectionString = connectionString,
            .ServerName = Convert.ToString(b.DataSource, Globalization.CultureInfo.InvariantCulture),
            .DatabaseName = Convert.ToString(b.InitialCatalog, Globalization.CultureInfo.InvariantCulture),
            .FatoraID = fatoraId,
            .Sheet = sheet,
            .BookType = bookType,
            .DocumentNo = If(documentNo, ""),
            .ScreenTitle = If(screenTitle, ""),
            .UserNo = userNo,
            .PostingTask = postingTask,
            .PrintRequested = printRequested,
            .QueuedStamp = Stopwatch.GetTimestamp()
        }

        ' Written before the entry joins the list; if writing fails, TracePath is empty but the
        ' entry is still registered.
        WriteTrace(entry)

        SyncLock Gate
            Entries.Add(entry)
        End SyncLock
        ' Raised outside the lock; the event itself is only posted, not run here.
        RaiseChanged()
        Return entry
    End Function

    Public Shared Sub Complete(entry As SilaInvoiceApprovalEntry, outcomeText As String)
        If entry Is Nothing Then Return
        SyncLock Gate
            ' Only a pending entry changes state, so a second Complete is ignored; this Return
            ' also exits the Sub, so Changed is not raised.
            If entry.State <> SilaInvoiceApprovalState.Pending Then Return
            ' A blank outcome means success, for example "" gives Succeeded. " timeout " gives
            ' Failed with FailureText "timeout".
            If String.IsNullOrWhiteSpace(outcomeText) Then
                entry.State = SilaInvoiceApprovalState.Succeeded
                entry.FailureText = ""
            Else
                entry.State = SilaInvoiceApprovalState.Failed
                entry.FailureText = outcomeText.Trim()
            End If
            ' Failed entries stay in the list, and their trace stays on disk, until Acknowledge.
            If entry.State = SilaInvoiceApprovalState.Succeeded Then
                Entries.Remove(entry)
                DeleteTraceQuiet(entry.TracePath)
            End If
        End SyncLock
        RaiseChanged()
    End Sub

#End Region

#Region "إقرار"

    ''' <summary>
    ''' Removes the entry whatever its state and deletes its trace after releasing the lock.
    ''' </summary>
    Public Shared Sub Acknowledge(entry As SilaInvoiceApprovalEntry)
        If entry Is Nothing Then Return
        SyncLock Gate
            entry.Acknowledged = True
            Entries.Remove(entry)
        End SyncLock
        DeleteTraceQuiet(entry.TracePath)
        RaiseChanged()
    End Sub

#End Region

#Region "استعلام"

    ''' <summary>
    ''' Counts only pending entries whose connection string matches exactly.
    ''' </summary>
    Public Shared Function PendingCount(connectionString As String) As Integer
        SyncLock Gate
            Return Entries.AsEnumerable().Count(
                Function(e) e.State = SilaInvoiceApprovalState.Pending AndAlso
                            SameCompany(e, connectionString))
        End SyncLock
    End Function

    ''' <summary>
    ''' Takes a snapshot array under the lock, so callers can await the tasks without holding Gate.
    ''' </summary>
    Public Shared Function PendingTasks(connectionString As String) As Threading.Tasks.Task(Of String)()
        SyncLock Gate
            Return Entries _
                .Where(Function(e) e.State = SilaInvoiceApprovalState.Pending AndAlso
                                    SameCompany(e, connectionString)) _
                .Select(Function(e) e.PostingTask) _
                .ToArray()
        End SyncLock
    End Function

    Public Shared Function WaitPendingAsync(connectionString As String) As Threading.Tasks.Task
        Dim tasks = PendingTasks(connectionString)
        If tasks.Length = 0 Then Return Threading.Tasks.Task.CompletedTask
        ' Postings registered after the snapshot are not awaited, and the returned task faults if
        ' any posting task faults.
        Return Threading.Tasks.Task.WhenAll(tasks)
    End Function

    ''' <summary>
    ''' Returns a new list, but its items are the same entry objects the ledger holds.
    ''' </summary>
    Public Shared Function Failed(connectionString As String) As IList(Of SilaInvoiceApprovalEntry)
        SyncLock Gate
            Return Entries _
                .Where(Function(e) e.State = SilaInvoiceApprovalState.Failed AndAlso
                                   Not e.Acknowledged AndAlso
                                   SameCompany(e, connectionString)) _
                .ToList()
        End SyncLock
    End Function

    Public Shared Function HasUnacknowledgedFailure(connectionString As String) As Boolean
        Return Failed(connectionString).Count > 0
    End Function

    ''' <summary>
    ''' Matches the task by reference, so only the exact task object passed to Register is
    ''' recognised.
    ''' </summary>
    Public Shared Function IsLedgeredPosting(task As Threading.Tasks.Task(Of String),
                                             connectionString As String) As Boolean
        If task Is Nothing Then Return False
        SyncLock Gate
            Return Entries.Any(Function(e) e.State = SilaInvoiceApprovalState.Pending AndAlso
                                           ReferenceEquals(e.PostingTask, task) AndAlso
                                           SameCompany(e, connectionString))
        End SyncLock
    End Function

    Public Shared Function FindPending(connectionString As String,
                                       fatoraId As Long,
                                       sheet As Long) As SilaInvoiceApprovalEntry
        SyncLock Gate
            ' Returns the first match in registration order, or Nothing.
            Return Entries.FirstOrDefault(
                Function(e) e.State = SilaInvoiceApprovalState.Pending AndAlso
                              SameCompany(e, connectionString) AndAlso
                              e.FatoraID = fatoraId AndAlso e.Sheet = sheet)
        End SyncLock
    End Function

#End Region

#Region "Leftovers"

    ''' <summary>
    ''' Scans every .json trace in the folder and keeps those whose server and database match,
    ''' ignoring case. On an error it logs and returns what was collected so far.
    ''' </summary>
    Public Shared Function ReadLeftovers(server As String, database As String) As IList(Of SilaInvoiceApprovalLeftover)
        Dim result As New List(Of SilaInvoiceApprovalLeftover)()
        Try
            If Not Directory.Exists(TraceFolder) Then Return result
            For Each path In Directory.GetFiles(TraceFolder, "*.json")
                Dim item = TryReadLeftover(path, server, database)
                If item IsNot Nothing Then result.Add(item)
            Next
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "VelratoInvoiceApprovalLedger.ReadLeftovers", "", Nothing)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Lets callers remove a leftover's file by the TracePath that ReadLeftovers set.
    ''' </summary>
    Public Shared Sub DeleteLeftoverTrace(path As String)
        DeleteTraceQuiet(path)
    End Sub

    Private Shared Function TryReadLeftover(path As String, server As String, database As String) As SilaInvoiceApprovalLeftover
        Try
            Dim json = File.ReadAllText(path, Encoding.UTF8)
            Dim item = JsonConvert.DeserializeObject(Of SilaInvoiceApprovalLeftover)(json)
            If item Is Nothing Then Return Nothing
            ' Leftovers are matched by server and database names, not by connection string, since
            ' the snapshot has none.
            If Not String.Equals(item.ServerName, server, StringComparison.OrdinalIgnoreCase) OrElse
               Not String.Equals(item.DatabaseName, database, StringComparison.OrdinalIgnoreCase) Then
                Return Nothing
            End If
            ' The path comes from the file actually read, not from the serialized content.
            item.TracePath = path
            Return item
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "VelratoInvoiceApprovalLedger.TryReadLeftover", "", Nothing)
            Return Nothing
        End Try
    End Function

#End Region

#Region "مساعدات"

    Private Shared Function SameCompany(entry As SilaInvoiceApprovalEntry,
                                        connectionString As String) As Boolean
        ' An ordinal, exact comparison with Nothing treated as "", so strings that differ only in
        ' key order or case count as different companies.
        Return String.Equals(entry.ConnectionString, If(connectionString, ""), StringComparison.Ordinal)
    End Function

    Private Shared Sub WriteTrace(entry As SilaInvoiceApprovalEntry)
        Try
            Directory.CreateDirectory(TraceFolder)
            ' The file name comes from the entry Id formatted with "N", giving one file per entry.
            entry.TracePath = Path.Combine(TraceFolder, entry.Id.ToString("N", Globalization.CultureInfo.InvariantCulture) & ".json")
            ' The snapshot omits the connection string and the task, so the trace holds only
            ' identifying fields.
            Dim snapshot As New SilaInvoiceApprovalLeftover() With {
                .ServerName = entry.ServerName,
                .DatabaseName = entry.DatabaseName,
                .FatoraID = entry.FatoraID,
                .Sheet = entry.Sheet,
                .BookType = entry.BookType,
                .DocumentNo = entry.DocumentNo,
                .ScreenTitle = entry.ScreenTitle,
                .UserNo = entry.UserNo,
                .StartedUtc = entry.StartedUtc
            }
            File.WriteAllText(entry.TracePath, JsonConvert.SerializeObject(snapshot, Formatting.None), Encoding.UTF8)
        Catch ex As Exception
            entry.TracePath = ""
            VelratoFailureDiagnostics.Capture(ex, "VelratoInvoiceApprovalLedger.WriteTrace", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A blank path, for example when WriteTrace failed, is a no-op, and delete failures are
    ''' logged, not thrown.
    ''' </summary>
    Private Shared Sub DeleteTraceQuiet(path As String)
        If String.IsNullOrWhiteSpace(path) Then Return
        Try
            If File.Exists(path) Then File.Delete(path)
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "VelratoInvoiceApprovalLedger.DeleteTrace", "", Nothing)
        End Try
    End Sub

    Private Shared Sub RaiseChanged()
        Dim ctx As Threading.SynchronizationContext
        ' Reads _ui directly rather than through UiContext, so raising an event never captures a
        ' context.
        SyncLock Gate
            ctx = _ui
        End SyncLock
        If ctx Is Nothing Then Return
        Try
            ' Post queues the callback asynchronously; any exception from Post is swallowed.
            ctx.Post(AddressOf RaiseChangedCallback, Nothing)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the captured UI context, so handlers can touch the UI.
    ''' </summary>
    Private Shared Sub RaiseChangedCallback(state As Object)
        RaiseEvent Changed()
    End Sub

#End Region

End Class
