' Records each screen operation as a numbered step and outcome, keeps the latest events in memory,
' and writes them to a per-session JSON file for failure diagnostics. BeginOperation pushes an
' instance onto an ambient per-async-flow stack. StartStep, the Confirm methods and MarkUnknown
' move it through Prepare, then Save as Running, then Succeeded, RolledBack or Unknown, and after
' Succeeded only Post or Display. Every change goes through Append into a shared ring of at most
' 256 events, and one background writer persists that ring. A separate one-time job hashes the
' assembly file and stamps the hash into every stored event.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Newtonsoft.Json

Public NotInheritable Class VelratoOperationEvidenceEvent
    Public Property SchemaVersion As Integer = 1
    Public Property OperationId As Guid
    Public Property Sequence As Integer
    Public Property OccurredUtc As Date
    Public Property Screen As String
    Public Property Action As VelratoOperationStep
    Public Property Outcome As VelratoOperationOutcome
    Public Property ModuleVersionId As Guid
    Public Property ModuleFileSha256 As String
    Public Property FileVersion As String
End Class

Public NotInheritable Class VelratoOperationEvidence
    Implements IDisposable
    Private Shared ReadOnly Ambient As New AsyncLocal(Of VelratoOperationEvidence)
    Private Shared ReadOnly RingSync As Object = New Object()
    Private Shared ReadOnly Ring As New Queue(Of VelratoOperationEvidenceEvent)()
    ''' <summary>
    ''' Names this process's evidence file, so each process writes its own file.
    ''' </summary>
    Private Shared ReadOnly SessionId As String = Guid.NewGuid().ToString("N")
    ''' <summary>
    ''' Replaced by the hex SHA-256 of the assembly once PrepareFingerprint finishes, and stays as
    ''' is if hashing fails.
    ''' </summary>
    Private Shared BinarySha256 As String = "UNAVAILABLE"
    Private Shared ReadOnly BinaryVersion As String = (From value As AssemblyFileVersionAttribute In GetType(VelratoOperationEvidence).Assembly.GetCustomAttributes(GetType(AssemblyFileVersionAttribute), False) Select value.Version).FirstOrDefault()
    ''' <summary>
    ''' An Integer so Interlocked.CompareExchange can make the hash job start only once per process.
    ''' </summary>
    Private Shared _fingerprintQueued As Integer
    Private Shared _writerQueued As Boolean
    ''' <summary>
    ''' Bumped under RingSync whenever ring content changes; PersistRing compares it to tell whether
    ''' it must write again.
    ''' </summary>
    Private Shared _revision As Long
    ''' <summary>
    ''' The operation that was ambient when this one began, restored on Dispose unless it was
    ''' already disposed.
    ''' </summary>
    Private ReadOnly _previous As VelratoOperationEvidence
    Private ReadOnly _id As Guid = Guid.NewGuid()
    Private ReadOnly _screen As String
    Private ReadOnly _sync As Object = New Object()
    Private _sequence As Integer
    Private _outcome As VelratoOperationOutcome = VelratoOperationOutcome.NotStarted
    Private _step As VelratoOperationStep
    Private _disposed As Boolean
    ''' <summary>
    ''' Only screen types from this assembly are accepted. The instance becomes the ambient
    ''' operation before its first Prepare event is appended, so diagnostics show it at once.
    ''' </summary>
    Private Sub New(screen As Type)
        If screen Is Nothing OrElse screen.Assembly IsNot GetType(VelratoOperationEvidence).Assembly Then Throw New ArgumentException("Application screen type required")
        _screen = screen.Name
        If Interlocked.CompareExchange(_fingerprintQueued, 1, 0) = 0 Then ThreadPool.QueueUserWorkItem(AddressOf PrepareFingerprint)
        VelratoFailureDiagnostics.OperationEvidenceProvider = AddressOf CurrentDiagnostic
        _previous = Ambient.Value
        Ambient.Value = Me
        Append(VelratoOperationStep.Prepare, VelratoOperationOutcome.NotStarted)
    End Sub
    Public Shared Function BeginOperation(screen As Type) As VelratoOperationEvidence
        Return New VelratoOperationEvidence(screen)
    End Function
    Public ReadOnly Property OperationId As Guid
        Get
            Return _id
        End Get
    End Property
    Public Sub StartStep(stepValue As VelratoOperationStep)
        SyncLock _sync
            If _disposed Then Throw New ObjectDisposedException(NameOf(VelratoOperationEvidence))
            If Not [Enum].IsDefined(GetType(VelratoOperationStep), stepValue) Then Throw New ArgumentOutOfRangeException(NameOf(stepValue))
            ' Outcome rules in order: a RolledBack or Unknown operation takes no steps, a
            ' Succeeded one takes only Post or Display, Post and Display need Succeeded, and a
            ' Running save must first be confirmed or marked unknown.
            If _outcome = VelratoOperationOutcome.RolledBack OrElse _outcome = VelratoOperationOutcome.Unknown Then Throw New InvalidOperationException("Terminal operation requires a new reference")
            If _outcome = VelratoOperationOutcome.Succeeded AndAlso stepValue <> VelratoOperationStep.Post AndAlso stepValue <> VelratoOperationStep.Display Then Throw New InvalidOperationException("Saved operation cannot be executed again")
            If _outcome <> VelratoOperationOutcome.Succeeded AndAlso (stepValue = VelratoOperationStep.Post OrElse stepValue = VelratoOperationStep.Display) Then Throw New InvalidOperationException("Save must be confirmed before post-processing")
            If _outcome = VelratoOperationOutcome.Running Then Throw New InvalidOperationException("Running save must be reconciled first")
            ' Post and Display keep Succeeded, Save becomes Running and other steps stay
            ' NotStarted. For example Prepare, StartStep(Save), ConfirmSucceeded, StartStep(Post)
            ' records NotStarted, Running, Succeeded, Succeeded.
            Append(stepValue, If(_outcome = VelratoOperationOutcome.Succeeded, _outcome, If(stepValue = VelratoOperationStep.Save, VelratoOperationOutcome.Running, VelratoOperationOutcome.NotStarted)))
        End SyncLock
    End Sub
    Public Sub ConfirmSucceeded()
        SyncLock _sync
            If _outcome <> VelratoOperationOutcome.Running OrElse _step <> VelratoOperationStep.Save Then Throw New InvalidOperationException("Save must be running before confirmation")
            Append(_step, VelratoOperationOutcome.Succeeded)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Unlike ConfirmSucceeded, this needs only a Running outcome and does not check that the
    ''' current step is Save.
    ''' </summary>
    Public Sub ConfirmRolledBack()
        SyncLock _sync
            If _outcome <> VelratoOperationOutcome.Running Then Throw New InvalidOperationException("Only a running operation can confirm rollback")
            Append(_step, VelratoOperationOutcome.RolledBack)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Does nothing unless a save is Running. Dispose calls it, so an unconfirmed save ends as
    ''' Unknown.
    ''' </summary>
    Public Sub MarkUnknown()
        SyncLock _sync
            If _outcome = VelratoOperationOutcome.Running Then Append(_step, VelratoOperationOutcome.Unknown)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Callers hold _sync, and this then takes RingSync. CurrentDiagnostic takes the locks in the
    ''' same order.
    ''' </summary>
    Private Sub Append(stepValue As VelratoOperationStep, state As VelratoOperationOutcome)
        _sequence += 1 : _step = stepValue : _outcome = state
        Dim evt As New VelratoOperationEvidenceEvent With {.OperationId = _id, .Sequence = _sequence, .OccurredUtc = DateTime.UtcNow, .Screen = _screen, .Action = stepValue, .Outcome = state, .ModuleVersionId = GetType(VelratoOperationEvidence).Module.ModuleVersionId, .ModuleFileSha256 = Volatile.Read(BinarySha256), .FileVersion = BinaryVersion}
        SyncLock RingSync
            ' The hash is read again under RingSync because PrepareFingerprint may have written it
            ' since the object initializer ran. Events enqueued before that write get the value
            ' when it rewrites the ring.
            evt.ModuleFileSha256 = Volatile.Read(BinarySha256)
            Ring.Enqueue(evt) : _revision += 1
            ' The ring is shared by all operations, so the 257th event drops the oldest one,
            ' whichever operation it belongs to.
            While Ring.Count > 256 : Ring.Dequeue() : End While
            ' Only one persist job is queued at a time, and PersistRing clears the flag when it
            ' stops.
            If Not _writerQueued Then _writerQueued = True : ThreadPool.QueueUserWorkItem(AddressOf PersistRing)
        End SyncLock
    End Sub
    Private Shared Sub PrepareFingerprint(unused As Object)
        Try
            Dim value As String
            ' Hashes the assembly file on disk and formats the digest as uppercase hex without
            ' dashes.
            Using stream = File.OpenRead(GetType(VelratoOperationEvidence).Assembly.Location), digest = SHA256.Create() : value = BitConverter.ToString(digest.ComputeHash(stream)).Replace("-", "") : End Using
            SyncLock RingSync
                Volatile.Write(BinarySha256, value)
                For Each evt In Ring : evt.ModuleFileSha256 = value : Next
                _revision += 1
                If Not _writerQueued Then _writerQueued = True : ThreadPool.QueueUserWorkItem(AddressOf PersistRing)
            End SyncLock
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty string when no operation is ambient in the current async flow. Otherwise it
    ''' returns key=value lines followed by the JSON events of that operation still in the ring.
    ''' </summary>
    Public Shared Function CurrentDiagnostic() As String
        Dim op = Ambient.Value
        If op Is Nothing Then Return String.Empty
        SyncLock op._sync : Return "OperationEvidenceVersion=1" & Environment.NewLine & "OperationId=" & op._id.ToString("N") & Environment.NewLine & "AffectedScreen=" & op._screen & Environment.NewLine & "OperationAction=" & op._step.ToString() & Environment.NewLine & "OperationState=" & op._outcome.ToString() & Environment.NewLine & "OperationEvents=" & ExportOperation(op._id) : End SyncLock
    End Function
    Public Shared Function ExportOperation(operationId As Guid) As String
        SyncLock RingSync : Return JsonConvert.SerializeObject(Ring.Where(Function(value) value.OperationId = operationId).ToArray()) : End SyncLock
    End Function
    Private Shared Sub PersistRing(unused As Object)
        Try
            Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "Logs", "OperationsV1")
            ' Writes again until the revision read before a write still holds after it, so a
            ' change made during a write is never left unsaved.
            Do
                Dim revision As Long
                SyncLock RingSync : revision = _revision : End SyncLock
                PersistTo(folder, DateTime.UtcNow)
                SyncLock RingSync
                    If revision = _revision Then _writerQueued = False : Return
                End SyncLock
            Loop
        Catch
            ' Clearing the flag on failure lets the next Append or fingerprint update queue a new
            ' writer.
            SyncLock RingSync : _writerQueued = False : End SyncLock
        End Try
    End Sub
    Friend Shared Sub PersistTo(folder As String, nowUtc As Date)
        Dim bytes As Byte()
        SyncLock RingSync
            bytes = New UTF8Encoding(False).GetBytes(JsonConvert.SerializeObject(Ring.ToArray()))
        End SyncLock
        Dim folderInfo As New DirectoryInfo(folder)
        Dim scan = folderInfo
        ' Refuses to write if the folder or any existing ancestor is a reparse point.
        While scan IsNot Nothing
            If scan.Exists AndAlso (scan.Attributes And FileAttributes.ReparsePoint) <> 0 Then Throw New IOException("Ordinary evidence directory required")
            scan = scan.Parent
        End While
        Directory.CreateDirectory(folder)
        Dim destination = Path.Combine(folder, "operations-" & SessionId & ".json")
        Dim temp = destination & "." & Guid.NewGuid().ToString("N") & ".tmp"
        If File.Exists(destination) AndAlso (File.GetAttributes(destination) And FileAttributes.ReparsePoint) <> 0 Then Throw New IOException("Ordinary evidence file required")
        Try
            ' The snapshot goes to a uniquely named temp file, is flushed to disk, then replaces
            ' or becomes the destination, so readers see either the old file or the whole new one.
            ' The Finally removes the temp file if a step fails.
            Using stream As New FileStream(temp, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                stream.Write(bytes, 0, bytes.Length) : stream.Flush(True)
            End Using
            If File.Exists(destination) Then File.Replace(temp, destination, Nothing) Else File.Move(temp, destination)
        Finally
            If File.Exists(temp) Then File.Delete(temp)
        End Try
        Dim total As Long
        ' Sizes add up from newest to oldest. A file goes if it is past its age limit (one day for
        ' .tmp, seven for .json) or once the running total exceeds 10 MiB. With 6 MiB then 5 MiB
        ' files, the second brings the total to 11 MiB and is deleted.
        For Each item In folderInfo.GetFiles("operations-*").OrderByDescending(Function(value) value.LastWriteTimeUtc)
            If Regex.IsMatch(item.Name, "\Aoperations-[0-9a-f]{32}\.json(?:\.[0-9a-f]{32}\.tmp)?\z") AndAlso (item.Attributes And FileAttributes.ReparsePoint) = 0 Then
                total += item.Length
                If item.LastWriteTimeUtc < nowUtc.AddDays(If(item.Extension = ".tmp", -1, -7)) OrElse total > 10485760L Then
                    Try
                        item.Delete()
                    Catch ex As IOException
                    End Try
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Takes _sync again through MarkUnknown, which a Monitor lock allows. It restores the nearest
    ''' undisposed earlier operation as ambient, and only if this one is still ambient.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock _sync
            If _disposed Then Return
            MarkUnknown()
            _disposed = True
            If Ambient.Value Is Me Then
                Dim previous = _previous
                While previous IsNot Nothing AndAlso Volatile.Read(previous._disposed)
                    previous = previous._previous
                End While
                Ambient.Value = previous
            End If
        End SyncLock
    End Sub
End Class
