' Keeps an in-progress audio recording as a draft folder under the local application data, runs an
' external capture helper against it, and plays finished files. A draft's fields go to draft.xml
' through a write-then-replace step, and Recoverable reads them back for one company hash and
' user, skipping folders whose contents don't match. The recorder persists the draft, writes
' capture.xml and launches the helper with a mode and that file's path. After that it talks to the
' helper only through files: command.txt carries pause, resume and stop, and Poll reads
' status.xml. A session lease is held from launch until the helper exits.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Globalization
Imports System.Data.SqlClient

Public NotInheritable Class VelratoAudioDraft
    ''' <summary>
    ''' 100 MiB, or 104,857,600 bytes; it is also the cap applied to limits read back in
    ''' Recoverable.
    ''' </summary>
    Public Const MaximumBytes As Long = 100L * 1024L * 1024L
    Public Property SessionGuard As Action
    Public Property RequestID As Guid = Guid.NewGuid
    Public Property CompanyKey As String
    Public Property UserID As Long
    Public Property Storage As Integer
    Public Property DocumentID As Long
    Public Property DocumentType As Long
    Public Property ServiceID As Guid
    Public Property GroupName As String = ""
    ''' <summary>
    ''' The default title uses local time, while RecordedAt is UTC.
    ''' </summary>
    Public Property Title As String = "تسجيل صوتي — " & Date.Now.ToString("dd-MM-yyyy — HH-mm")
    Public Property Description As String = ""
    Public Property RecordedAt As Date = Date.UtcNow
    Public Property Seconds As Double
    Public Property ByteLimit As Long = MaximumBytes
    Public Property Root As String
    Public ReadOnly Property AudioPath As String
        Get
            Return Path.Combine(Root, "recording.m4a")
        End Get
    End Property
    Public ReadOnly Property AvailableSeconds As Integer
        Get
            ' Keeps 512 KiB in reserve, allows 12,000 bytes per second and clamps the result to
            ' 0..7200. With the default limit, (104,857,600 − 524,288) \ 12000 = 8694, so the
            ' result is 7200. A 2,000,000-byte limit gives 1,475,712 \ 12000 = 122 seconds, and
            ' any limit below 512 KiB gives 0.
            Return CInt(Math.Max(0L, Math.Min(7200L, (ByteLimit - 512L * 1024L) \ 12000L)))
        End Get
    End Property
    ''' <summary>
    ''' Returns SHA-256 over the upper-cased data source and catalog joined by "|", as 64 uppercase
    ''' hex digits with no dashes. The same server and database give the same key whatever the
    ''' casing or credentials.
    ''' </summary>
    Public Shared Function CompanyIdentity(cs As String) As String
        Dim b = New SqlConnectionStringBuilder(cs)
        Using hash = SHA256.Create()
            Return BitConverter.ToString(hash.ComputeHash(Encoding.UTF8.GetBytes(b.DataSource.ToUpperInvariant & "|" & b.InitialCatalog.ToUpperInvariant))).Replace("-", "")
        End Using
    End Function
    Private Shared Function OwnerRoot(company As String, user As Long) As String
        ' Only a 64-hex-digit key is accepted, which is the shape CompanyIdentity produces, so the
        ' key cannot carry separators or ".." into Path.Combine.
        If company.Length <> 64 OrElse Not company.All(Function(ch) Uri.IsHexDigit(ch)) Then Throw New ArgumentException("Invalid company identity")
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "AudioDrafts", company, user.ToString(CultureInfo.InvariantCulture))
    End Function
    Public Sub Persist()
        ' The folder is always the owner root plus RequestID in "N" form (32 hex digits).
        Dim target = Path.Combine(OwnerRoot(CompanyKey, UserID), RequestID.ToString("N"))
        ' A Root set earlier, for example by Recoverable, must resolve to that same path, ignoring
        ' case, or an IOException is thrown before anything is created; Root is then normalised to
        ' the derived path.
        If Root IsNot Nothing AndAlso Not String.Equals(Path.GetFullPath(Root), target, StringComparison.OrdinalIgnoreCase) Then Throw New IOException("Invalid draft ownership")
        Root = target
        Directory.CreateDirectory(Root)
        ' Refuses a junction or symbolic link standing in place of the draft folder.
        If File.GetAttributes(Root).HasFlag(FileAttributes.ReparsePoint) Then Throw New IOException("Invalid draft directory")
        ' XElement stores Date and Double values in XML form, which is what Recoverable's
        ' XmlConvert calls expect when reading them back.
        Dim xml = New XElement("draft", New XAttribute("version", "1"), New XElement("request", RequestID), New XElement("company", CompanyKey), New XElement("user", UserID), New XElement("storage", Storage), New XElement("doc", DocumentID), New XElement("kind", DocumentType), New XElement("service", ServiceID), New XElement("group", GroupName), New XElement("title", Title), New XElement("description", Description), New XElement("recorded", RecordedAt), New XElement("duration", Seconds), New XElement("limit", ByteLimit))
        AtomicSave(xml, Path.Combine(Root, "draft.xml"))
    End Sub
    Public Shared Sub AtomicSave(xml As XElement, target As String)
        ' Writes target.new first, then swaps it in with File.Replace, or File.Move on the first
        ' save. An interrupted write leaves the previous file whole, plus a stray .new file that
        ' DeleteOwned also removes.
        Dim replacement = target & ".new"
        xml.Save(replacement)
        If File.Exists(target) Then File.Replace(replacement, target, Nothing) Else File.Move(replacement, target)
    End Sub
    Public Shared Function Recoverable(company As String, user As Long) As List(Of VelratoAudioDraft)
        Dim items = New List(Of VelratoAudioDraft)
        Dim parent = OwnerRoot(company, user)
        ' A user with no drafts yet gets an empty list.
        If Not Directory.Exists(parent) Then Return items
        For Each folder In Directory.GetDirectories(parent)
            Try
                Dim id As Guid
                ' Only folders named as an "N"-format GUID and not reparse points are considered.
                If Not Guid.TryParseExact(Path.GetFileName(folder), "N", id) OrElse File.GetAttributes(folder).HasFlag(FileAttributes.ReparsePoint) Then Continue For
                Dim xml = XElement.Load(Path.Combine(folder, "draft.xml"))
                ' The draft is accepted only when the stored company, user and request all match
                ' the arguments and the folder name.
                If xml.Elements("company").Value <> company OrElse CLng(xml.Elements("user").Value) <> user OrElse Guid.Parse(xml.Elements("request").Value) <> id Then Continue For
                ' ByteLimit is capped again at MaximumBytes, so a stored value cannot raise the
                ' limit.
                items.Add(New VelratoAudioDraft With {.Root = folder, .RequestID = id, .CompanyKey = company, .UserID = user, .Storage = CInt(xml.Elements("storage").Value), .DocumentID = CLng(xml.Elements("doc").Value), .DocumentType = CLng(xml.Elements("kind").Value), .ServiceID = Guid.Parse(xml.Elements("service").Value), .GroupName = xml.Elements("group").Value, .Title = xml.Elements("title").Value, .Description = xml.Elements("description").Value, .Seconds = XmlConvert.ToDouble(xml.Elements("duration").Value), .RecordedAt = XmlConvert.ToDateTime(xml.Elements("recorded").Value, XmlDateTimeSerializationMode.Utc), .ByteLimit = Math.Min(MaximumBytes, CLng(xml.Elements("limit").Value))})
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is XmlException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is UnauthorizedAccessException
            End Try
        Next
        ' Returns the drafts newest first by RecordedAt.
        Return items.OrderByDescending(Function(d) d.RecordedAt).ToList()
    End Function
    Public Sub DeleteOwned()
        ' Persist re-derives and checks Root from company, user and request before any deletion.
        Persist()
        ' Only these known names are deleted; any other file keeps the folder in place, because
        ' the folder is removed only when it ends up empty.
        For Each name In {"recording.m4a", "capture.pcm", "format.bin", "status.xml", "status.xml.new", "command.txt", "command.txt.new", "capture.xml", "codec-probe.m4a", "draft.xml", "draft.xml.new"}
            Dim filePath = Path.Combine(Root, name) : If File.Exists(filePath) Then File.Delete(filePath)
        Next
        If Not Directory.EnumerateFileSystemEntries(Root).Any() Then Directory.Delete(Root)
    End Sub
End Class
Public NotInheritable Class VelratoArchiveAudioRecorder
    Implements IArchiveAudioRecorder
    ''' <summary>
    ''' The draft instance is shared with the caller, and Poll writes the recorded seconds back into
    ''' it.
    ''' </summary>
    Private ReadOnly draft As VelratoAudioDraft
    Private worker As Diagnostics.Process
    ''' <summary>
    ''' Acquired in Launch and released once the helper exits, or handed to Dispose's background
    ''' task.
    ''' </summary>
    Private lease As VelratoAudioSessionLease
    Private lastStatus As New VelratoAudioStatus
    ''' <summary>
    ''' Stall detection falls back to this time until status.xml exists.
    ''' </summary>
    Private launchedAt As Date
    ''' <summary>
    ''' Stays Nothing until the first Finish; Poll measures the kill grace period from it.
    ''' </summary>
    Private stopRequestedAt As Date
    Public Sub New(value As VelratoAudioDraft)
        draft = value
    End Sub
    Public Shared Function HelperPath() As String
        Dim helperFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VelratoWaveCapture64.exe")
        ' The helper executable must sit in the application's base directory.
        If Not File.Exists(helperFile) Then Throw New FileNotFoundException("مكوّن التسجيل غير موجود؛ أعد تجهيز حزمة سيلا.", helperFile)
        Return helperFile
    End Function
    Public Shared Function Devices() As List(Of KeyValuePair(Of String, String))
        ' The entry with an empty ID comes first, ahead of the active capture endpoints.
        Dim result = New List(Of KeyValuePair(Of String, String)) From {New KeyValuePair(Of String, String)("", "ميكروفون ويندوز الافتراضي")}
        Using enumerator = New NAudio.CoreAudioApi.MMDeviceEnumerator
            For Each device In enumerator.EnumerateAudioEndPoints(NAudio.CoreAudioApi.DataFlow.Capture, NAudio.CoreAudioApi.DeviceState.Active)
                ' Each endpoint is disposed right after its ID and friendly name are copied.
                Using device
                    result.Add(New KeyValuePair(Of String, String)(device.ID, device.FriendlyName))
                End Using
            Next
        End Using
        Return result
    End Function
    Private Sub Launch(mode As String)
        ' The lease is taken before any file work, and the Catch releases it if launching fails,
        ' then rethrows.
        lease = VelratoAudioSessionLease.Acquire()
        Try
            Dim statusPath = Path.Combine(draft.Root, "status.xml")
            ' Deletes a status file left from an earlier run, so Poll does not report that run's
            ' state for the new process.
            If File.Exists(statusPath) Then File.Delete(statusPath)
            Dim start = New ProcessStartInfo(HelperPath(), mode & " " & ControlChars.Quote & Path.Combine(draft.Root, "capture.xml") & ControlChars.Quote) With {.UseShellExecute = False, .CreateNoWindow = True, .WindowStyle = ProcessWindowStyle.Hidden}
            ' Set just before the process starts, so the 30-second stall timer counts from launch.
            launchedAt = Date.UtcNow
            worker = Diagnostics.Process.Start(start)
            lastStatus = New VelratoAudioStatus With {.State = "Starting"}
        Catch
            lease.Dispose() : lease = Nothing : Throw
        End Try
    End Sub
    Public Sub Start(device As String) Implements IArchiveAudioRecorder.Start
        ' A recorder starts once; a second Start throws.
        If worker IsNot Nothing Then Throw New InvalidOperationException("التسجيل بدأ بالفعل.")
        draft.Persist()
        Using parent = Diagnostics.Process.GetCurrentProcess
            ' Passes the device ID, this process's ID, its start time in UTC ticks and the seconds
            ' budget from AvailableSeconds.
            Dim xml = New XElement("capture", New XAttribute("version", "1"), New XElement("device", device), New XElement("parent", parent.Id), New XElement("parentStart", parent.StartTime.ToUniversalTime.Ticks), New XElement("seconds", draft.AvailableSeconds))
            VelratoAudioDraft.AtomicSave(xml, Path.Combine(draft.Root, "capture.xml"))
        End Using
        Launch("--archive-capture-v1")
    End Sub
    Public Sub Recover()
        draft.Persist()
        ' Recovery needs the capture.xml written by an earlier Start for this draft.
        If Not File.Exists(Path.Combine(draft.Root, "capture.xml")) Then Throw New IOException("لم يبدأ الالتقاط في هذه المسودة.")
        Launch("--archive-recover-v1")
    End Sub
    Private Sub Command(value As String)
        Dim target = Path.Combine(draft.Root, "command.txt")
        Dim replacement = target & ".new"
        ' Uses the same .new-then-replace order as AtomicSave, so command.txt is swapped in whole
        ' rather than written in place.
        File.WriteAllText(replacement, value)
        If File.Exists(target) Then File.Replace(replacement, target, Nothing) Else File.Move(replacement, target)
    End Sub
    Public Sub Pause() Implements IArchiveAudioRecorder.Pause
        Command("pause")
    End Sub
    Public Sub [Resume]() Implements IArchiveAudioRecorder.Resume
        Command("resume")
    End Sub
    Public Sub Finish() Implements IArchiveAudioRecorder.Finish
        Command("stop")
        ' Repeated calls rewrite the stop command but keep the first request time.
        If stopRequestedAt = Nothing Then stopRequestedAt = Date.UtcNow
    End Sub
    Public Function Poll() As VelratoAudioStatus Implements IArchiveAudioRecorder.Poll
        Dim statusPath = Path.Combine(draft.Root, "status.xml")
        If File.Exists(statusPath) Then
            Try
                Dim xml = XElement.Load(statusPath)
                ' An IOException while the helper replaces the file keeps the previous status.
                lastStatus = New VelratoAudioStatus With {.State = xml.Elements("state").Value, .Seconds = XmlConvert.ToDouble(xml.Elements("seconds").Value), .Level = XmlConvert.ToDouble(xml.Elements("level").Value), .ErrorText = xml.Elements("error").Value}
                draft.Seconds = lastStatus.Seconds
            Catch ex As IOException
            End Try
        End If
        If worker IsNot Nothing AndAlso Not worker.HasExited Then
            Dim changed = If(File.Exists(statusPath), File.GetLastWriteTimeUtc(statusPath), launchedAt)
            ' The status file may stay unchanged for 30 seconds, or 900 while encoding. Past that,
            ' Finish sends stop, and the process is killed once 5 seconds have passed since the
            ' first stop request. For example, a file unchanged for 31 seconds triggers stop; a
            ' poll 6 seconds later kills the helper and marks the status Failed.
            If (Date.UtcNow - changed).TotalSeconds > If(lastStatus.State = "Encoding", 900, 30) Then
                Finish()
                If (Date.UtcNow - stopRequestedAt).TotalSeconds > 5 Then worker.Kill() : lastStatus.State = "Failed" : lastStatus.ErrorText = "توقف المكوّن عن الاستجابة؛ أُوقف وبقي الجزء المكتوب للاستعادة."
            End If
        End If
        ' Once the helper has exited, the lease is released, and any last state other than Ready
        ' or Failed is turned into Failed.
        If worker IsNot Nothing AndAlso worker.HasExited Then
            If lease IsNot Nothing Then lease.Dispose() : lease = Nothing
            If lastStatus.State <> "Ready" AndAlso lastStatus.State <> "Failed" Then lastStatus.State = "Failed" : lastStatus.ErrorText = "توقف مكوّن التسجيل؛ يمكن استعادة الجزء المكتوب من المسودة."
        End If
        Return lastStatus
    End Function
    Public Sub Dispose() Implements IDisposable.Dispose
        If worker IsNot Nothing Then
            ' If the helper is still running, stop is sent, and a background task waits for it to
            ' exit before disposing the process and the lease. Dispose therefore returns at once
            ' while the lease stays held until the helper quits.
            If Not worker.HasExited Then
                Finish()
                Dim process = worker
                Dim ownedLease = lease
                Threading.Tasks.Task.Run(Sub()
                                             process.WaitForExit()
                                             process.Dispose()
                                             If ownedLease IsNot Nothing Then ownedLease.Dispose()
                                         End Sub)
                worker = Nothing
                lease = Nothing
                Return
            End If
            worker.Dispose() : worker = Nothing
        End If
        If lease IsNot Nothing Then lease.Dispose() : lease = Nothing
    End Sub
End Class

''' <summary>
''' Open drops any previous reader and output. The output device is created lazily on the first
''' Play, with the stored volume.
''' </summary>
Public NotInheritable Class VelratoArchiveAudioPlayer
    Implements IArchiveAudioPlayer
    Private reader As NAudio.Wave.MediaFoundationReader
    Private output As NAudio.Wave.WaveOutEvent
    Private volumeValue As Single = 1.0F
    Public Shared Function Supports(path As String) As Boolean
        ' The extension check ignores case.
        Return {".wav", ".mp3", ".m4a"}.Contains(IO.Path.GetExtension(path).ToLowerInvariant)
    End Function
    Public Sub Open(path As String) Implements IArchiveAudioPlayer.Open
        Dispose()
        Try
            reader = New NAudio.Wave.MediaFoundationReader(path)
        Catch
            Dispose() : Throw
        End Try
    End Sub
    Public Sub Play() Implements IArchiveAudioPlayer.Play
        If reader Is Nothing Then Return
        If output Is Nothing Then
            Try
                output = New NAudio.Wave.WaveOutEvent
                output.Init(reader)
                output.Volume = volumeValue
            Catch
                If output IsNot Nothing Then output.Dispose() : output = Nothing
                Throw
            End Try
        End If
        ' Playing at or past the end restarts from the beginning.
        If Position >= Duration Then Position = TimeSpan.Zero
        output.Play()
    End Sub
    Public Sub Pause() Implements IArchiveAudioPlayer.Pause
        If output IsNot Nothing Then output.Pause()
    End Sub
    Public Property Position As TimeSpan Implements IArchiveAudioPlayer.Position
        Get
            Return If(reader IsNot Nothing, reader.CurrentTime, TimeSpan.Zero)
        End Get
        Set(value As TimeSpan)
            ' Clamps to 0..Duration; on a 300-second file, −5 s becomes 0 and 500 s becomes 300.
            If reader IsNot Nothing Then reader.CurrentTime = TimeSpan.FromSeconds(Math.Max(0, Math.Min(Duration.TotalSeconds, value.TotalSeconds)))
        End Set
    End Property
    Public ReadOnly Property Duration As TimeSpan Implements IArchiveAudioPlayer.Duration
        Get
            Return If(reader IsNot Nothing, reader.TotalTime, TimeSpan.Zero)
        End Get
    End Property
    Public Property Volume As Single Implements IArchiveAudioPlayer.Volume
        Get
            Return volumeValue
        End Get
        Set(value As Single)
            ' Clamped to 0..1 and remembered, so a later Play applies it to a new output.
            volumeValue = Math.Max(0.0F, Math.Min(1.0F, value))
            If output IsNot Nothing Then output.Volume = volumeValue
        End Set
    End Property
    Public ReadOnly Property Playing As Boolean Implements IArchiveAudioPlayer.Playing
        Get
            Return output IsNot Nothing AndAlso output.PlaybackState = NAudio.Wave.PlaybackState.Playing
        End Get
    End Property
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The output is stopped before it is disposed, then the reader goes; fields are nulled, so
        ' repeated calls do nothing.
        If output IsNot Nothing Then output.Stop() : output.Dispose() : output = Nothing
        If reader IsNot Nothing Then reader.Dispose() : reader = Nothing
    End Sub
End Class
''' <summary>
''' Poll's snapshot. The shown code uses the states Idle, Starting, Encoding, Ready and Failed; the
''' helper writes the others.
''' </summary>
Public NotInheritable Class VelratoAudioStatus
    Public Property State As String = "Idle"
    Public Property Seconds As Double
    Public Property Level As Double
    Public Property ErrorText As String = ""
End Class
