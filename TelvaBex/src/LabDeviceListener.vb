' Keeps one TCP receiver per configured laboratory instrument and reconciles that set against the
' instrument table in the company database. Start reads the matching rows, either for this machine
' or for every machine in service mode. It disposes receivers whose settings changed or vanished
' and creates the missing ones, which either bind a local port and accept connections or dial out
' to the device address and redial. Each session cuts incoming bytes into framed messages, hands
' them to the ingest service and writes back a framed reply. The receiver dictionary, connection
' scope, mode and timer are guarded by one lock object, and a periodic timer re-runs the start
' path so configuration changes are picked up.
Imports System.Collections.Concurrent
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Threading.Tasks

''' <summary>
''' سيلا هو من يفتح اتصال الأجهزة؛ شاشة الأجهزة بسيلا تتحكم فيه. عند عدم تفعيل جهاز يتوقف استقباله.
''' </summary>
Public NotInheritable Class LabDeviceListener

    ' ============================================================================
    '  عضوية استقبال الأجهزة
    ' ============================================================================

    Private Shared ReadOnly gate As New Object()
    ''' <summary>
    ''' Keyed by the instrument IDNumber. Entries marked duplicate stay in here without holding a
    ''' socket.
    ''' </summary>
    Private Shared ReadOnly listeners As New Dictionary(Of Long, InstrumentListener)()
    Private Shared scope As String = ""
    ''' <summary>
    ''' Last connection string recorded by a start path. Stop does not clear it, so Refresh and the
    ''' watch timer can restart from it later.
    ''' </summary>
    Private Shared connectionScope As String = ""
    ''' <summary>
    ''' Human-readable summary, overwritten by each start path and by Stop, and shown as the first
    ''' status line.
    ''' </summary>
    Public Shared Property LastState As String = "متوقف"
    ''' <summary>
    ''' Non-empty only after the desktop start path stepped aside because another machine's service
    ''' holds the receiving role.
    ''' </summary>
    Public Shared Property YieldReason As String = ""

    ''' <summary>
    ''' True when the last start covered all machines. Refresh uses it to pick which start path to
    ''' call again.
    ''' </summary>
    Public Shared Property ServiceMode As Boolean = False
    ''' <summary>بادئة سطر الحالة في ملخص خدمة سيلا (يستخرجها واجهة الإدارة).</summary>
    Public Const StatusPrefix As String = "أجهزة المختبر: "
    ''' <summary>بادئة بند جهاز داخل ملخص الخدمة.</summary>
    Public Const StatusBullet As String = "  • "
    ''' <summary>
    ''' When not Nothing, DesktopYieldReason returns it unchanged without touching the database. An
    ''' empty value lets the desktop start normally.
    ''' </summary>
    Friend Shared TestYieldOverride As String
    ''' <summary>
    ''' Used as both the first delay and the period of the watch timer. It is read only when
    ''' StartWatch creates the timer, so changing it afterwards has no effect on a running timer.
    ''' </summary>
    Friend Shared WatchEvery As TimeSpan = TimeSpan.FromSeconds(60)

    Private Shared watch As System.Threading.Timer
    ''' <summary>
    ''' 0 or 1, switched with Interlocked so a tick that starts while another is still running
    ''' returns at once.
    ''' </summary>
    Private Shared watchBusy As Integer
    ''' <summary>
    ''' Mode fixed when StartWatch is called. It is kept apart from ServiceMode, which each start
    ''' path overwrites.
    ''' </summary>
    Private Shared watchService As Boolean
    Private Sub New()
    End Sub

    ''' <summary>اسم هذا الكمبيوتر.</summary>
    Public Shared ReadOnly Property MachineName As String
        Get
            ' Compared case-insensitively with HostMachine in Start's query and passed to the
            ' ingest service as the receiving machine.
            Return Environment.MachineName
        End Get
    End Property

    ''' <summary>يوجد مستمع شغال الآن؟</summary>
    Public Shared ReadOnly Property IsRunning As Boolean
        Get
            SyncLock gate
                ' Counts only receivers in an active state; duplicates, failed binds and stopped
                ' receivers are not counted.
                Return listeners.Values.Any(Function(l) l.IsActive)
            End SyncLock
        End Get
    End Property

    ' ============================================================================
    '  تشغيل سريع
    ' ============================================================================

    ''' <summary>تشغيل صريح من نموذج VB6: هذا الكمبيوتر فقط يستقبل نتائج أجهزته.</summary>
    Public Shared Function StartForThisMachine(connectionString As String) As Integer
        ' A blank connection string returns 0 and leaves any running receivers untouched.
        If String.IsNullOrWhiteSpace(connectionString) Then Return 0
        ' When the holder's service is alive, this machine stops its own receivers. It still
        ' records the connection and desktop mode, so a later Refresh or watch tick checks again
        ' and takes over once the holder is no longer alive.
        Dim reason = DesktopYieldReason(connectionString)
        If reason.Length > 0 Then
            [Stop]()
            SyncLock gate
                connectionScope = connectionString
                ServiceMode = False
                YieldReason = reason
                LastState = reason
            End SyncLock
            Return 0
        End If
        YieldReason = ""
        Return Start(connectionString, False)
    End Function

    ''' <summary>التشغيل من خدمة سيلا لكل أجهزة الشركة.</summary>
    Public Shared Function StartForService(connectionString As String) As Integer
        If String.IsNullOrWhiteSpace(connectionString) Then Return 0
        YieldReason = ""
        Return Start(connectionString, True)
    End Function

    Private Shared Function DesktopYieldReason(connectionString As String) As String
        If TestYieldOverride IsNot Nothing Then Return TestYieldOverride
        Try
            ' Any failure reading or judging the claim is swallowed and yields an empty reason, so
            ' the desktop goes on to listen.
            Dim holder = SilaMainDeviceClaimRepository.Read(connectionString)
            ' The liveness check is given the database time carried by the holder row, not this
            ' machine's clock.
            If SilaMainDeviceClaimPolicy.IsServiceAlive(holder, holder.DatabaseUtcNow) Then
                Return "يستقبل الجهاز الرئيسي «" & holder.MachineName & "» نتائج الأجهزة عبر خدمات سيلا؛ هذا الكمبيوتر لا يستمع."
            End If
        Catch
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns how many receivers exist after reconciliation, minus duplicates; any early failure
    ''' returns 0 after stopping everything. The database work runs outside the lock, and only the
    ''' dictionary update takes it.
    ''' </summary>
    Private Shared Function Start(connectionString As String, allMachines As Boolean) As Integer
        Dim rows As DataTable
        Try
            ' A non-medical company gets no receivers at all, so anything left running from an
            ' earlier scope is closed.
            If Not LabDefaultCatalogService.IsMedicalCompany(connectionString) Then
                [Stop]()
                LastState = "الشركة ليست نشاطًا طبيًا؛ لا استماع للأجهزة."
                Return 0
            End If
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                Dim schema = MedicalSchemaReadinessService.InspectLaboratoryDevicesCached(connection)
                If Not schema.IsReady Then
                    [Stop]() : LastState = "جداول ربط الأجهزة غير جاهزة في قاعدة هذه الشركة." : Return 0
                End If
                ' Keeps rows that are not deleted, are active and listening, and have a positive
                ' port. The protocol must be server mode (also the default when null) or client
                ' mode with a non-blank device IP. Rows are filtered to this host unless @all is
                ' set, and ordered by ID so new receivers are created in a fixed order.
                Using command As New SqlClient.SqlCommand(
                    "SELECT IDNumber,InstrumentName,ListenPort,ISNULL(CharsetName,N'') CharsetName,ISNULL(Protocol,N'HL7-MLLP') Protocol,LTRIM(RTRIM(ISNULL(DeviceIp,N''))) DeviceIp,ISNULL(ModelName,N'') ModelName,ISNULL(DeviceFamily,N'') DeviceFamily FROM dbo.TblLabInstrument WHERE Del=0 AND IsActive=1 AND IsListening=1 AND ISNULL(ListenPort,0)>0 AND (ISNULL(Protocol,N'HL7-MLLP')=N'HL7-MLLP' OR (Protocol=N'HL7-MLLP-CLIENT' AND LTRIM(RTRIM(ISNULL(DeviceIp,N'')))<>N'')) AND (@all=1 OR UPPER(ISNULL(HostMachine,N''))=UPPER(@machine)) ORDER BY IDNumber", connection)
                    command.Parameters.Add("@machine", SqlDbType.NVarChar, 100).Value = MachineName
                    command.Parameters.Add("@all", SqlDbType.Bit).Value = allMachines
                    rows = MedicalServiceExecutionService.Table(command)
                End Using
            End Using
        Catch ex As Exception
            ' Any failure reading the configuration closes all receivers and reports only the
            ' exception type name.
            [Stop]()
            LastState = "تعذر قراءة إعداد الأجهزة: " & ex.GetType().Name
            Return 0
        End Try
        SyncLock gate
            connectionScope = connectionString
            ServiceMode = allMachines
            Dim desired As New Dictionary(Of Long, DataRow)()
            For Each row As DataRow In rows.Rows
                ' If the same ID came back twice, the later row overwrites the earlier one.
                desired(Convert.ToInt64(row("IDNumber"), CultureInfo.InvariantCulture)) = row
            Next
            ' Walks a copied key list because entries are removed inside the loop, and removing
            ' while enumerating the live Keys collection would throw.
            For Each id In listeners.Keys.ToList()
                Dim target As DataRow = Nothing
                ' A receiver is rebuilt when it was a duplicate, so the port clash is judged
                ' again, or when its row is gone. It is also rebuilt when its port, device
                ' address, connection string, protocol family or trimmed charset changed. The
                ' instrument name is not compared, so a rename alone keeps the old name in the
                ' status.
                If listeners(id).IsDuplicate OrElse Not desired.TryGetValue(id, target) OrElse
                   listeners(id).Port <> Convert.ToInt32(target("ListenPort"), CultureInfo.InvariantCulture) OrElse
                   Not String.Equals(listeners(id).DeviceAddress, DeviceAddressOf(target), StringComparison.OrdinalIgnoreCase) OrElse
                   Not String.Equals(listeners(id).ConnectionString, connectionString, StringComparison.Ordinal) OrElse
                   listeners(id).BsProtocol <> UsesBsProtocol(target) OrElse
                   Not String.Equals(listeners(id).CharsetName, Convert.ToString(target("CharsetName"), CultureInfo.InvariantCulture).Trim(), StringComparison.OrdinalIgnoreCase) Then

                    listeners(id).Dispose()
                    listeners.Remove(id)
                End If
            Next
            ' Ports already held by surviving local receivers are claimed first. Client-mode
            ' receivers never bind a local port, so they are left out.
            Dim portOwners As New Dictionary(Of Integer, String)()
            For Each listener In listeners.Values.Where(Function(item) Not item.ConnectsToDevice AndAlso Not item.IsDuplicate)
                If Not portOwners.ContainsKey(listener.Port) Then portOwners(listener.Port) = listener.InstrumentName
            Next
            ' New receivers start in ascending ID order, so on a clash between two new rows the
            ' lower ID wins. Example: IDs 3 and 7 both on 5100 with nothing running: 3 binds 5100
            ' and 7 is marked duplicate naming 3. On the next Start, 7 is disposed and recreated
            ' and is again marked duplicate, while 3 keeps the port.
            For Each item In desired.OrderBy(Function(e) e.Key)
                If listeners.ContainsKey(item.Key) Then Continue For
                Dim listener = New InstrumentListener(connectionString, item.Key, Convert.ToString(item.Value("InstrumentName"), CultureInfo.CurrentCulture), Convert.ToInt32(item.Value("ListenPort"), CultureInfo.InvariantCulture), Convert.ToString(item.Value("CharsetName"), CultureInfo.InvariantCulture), DeviceAddressOf(item.Value), UsesBsProtocol(item.Value))
                listeners(item.Key) = listener
                Dim ownerName As String = Nothing
                ' Client-mode receivers are never marked duplicate, so several may use the same
                ' port number.
                If Not listener.ConnectsToDevice AndAlso portOwners.TryGetValue(listener.Port, ownerName) Then
                    listener.MarkDuplicate(ownerName)
                Else
                    If Not listener.ConnectsToDevice Then portOwners(listener.Port) = listener.InstrumentName
                    ' Called inside the lock. For a local port the bind happens right here; client
                    ' mode only launches its background loop.
                    listener.Start()
                End If
            Next
            scope = connectionString
            Dim duplicates = listeners.Values.Where(Function(l) l.IsDuplicate).Count()
            Dim connected = listeners.Values.Where(Function(l) l.ConnectsToDevice).Count()
            ' Everything that is neither client-mode nor duplicate counts as listening, including
            ' receivers whose bind failed. Example: 5 receivers, 2 client-mode and 1 duplicate
            ' give listening = 5 − 2 − 1 = 2.
            Dim listening = listeners.Count - connected - duplicates
            Dim where As String = If(allMachines,
                " لكل أجهزة الشركة (خدمات سيلا على " & MachineName & ").", " على " & MachineName & ".")
            ' With no receivers, the text depends on the mode. Otherwise it joins only the
            ' non-zero counts with separators and then appends where the receivers run.
            LastState = If(listeners.Count = 0,
                If(allMachines,
                    "لا أجهزة مفعّلة للاستقبال في هذه الشركة (خدمات سيلا على " & MachineName & ").",
                    "لا أجهزة مضبوطة للاستقبال على هذا الكمبيوتر (" & MachineName & ")."),
                If(listening > 0, "يستمع لـ " & listening.ToString(CultureInfo.CurrentCulture) & " جهاز", "") &
                If(listening > 0 AndAlso connected > 0, "، و", "") &
                If(connected > 0, "يتصل بـ " & connected.ToString(CultureInfo.CurrentCulture) & " جهاز", "") &
                If(duplicates > 0, If(listening + connected > 0, "، و", "") & duplicates.ToString(CultureInfo.CurrentCulture) & " جهاز بمنفذ مكرر", "") & where)
            Return listeners.Count - duplicates
        End SyncLock
    End Function


    ''' <summary>
    ''' Only client-mode rows yield an address. The empty string returned for every other row is
    ''' what makes a receiver bind a local port instead.
    ''' </summary>
    Private Shared Function DeviceAddressOf(row As DataRow) As String
        If Not String.Equals(Convert.ToString(row("Protocol"), CultureInfo.InvariantCulture), "HL7-MLLP-CLIENT", StringComparison.Ordinal) Then Return ""
        Return Convert.ToString(row("DeviceIp"), CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' Decides both how frames are decoded and which acknowledgment builder answers the device.
    ''' </summary>
    Private Shared Function UsesBsProtocol(row As DataRow) As Boolean
        Return LabAnalyzerFamily.UsesBarcodeOnly(LabAnalyzerFamily.OfRow(row))
    End Function

    ''' <summary>اختبار اتصال: صامت تماماً؛ بلا أي رمز يُكتب على الجهاز.</summary>
    Public Shared Function TryConnect(address As String, port As Integer, ByRef message As String) As Boolean
        message = ""
        ' Rejects a blank address or a port outside 1..65535 before any network work.
        If String.IsNullOrWhiteSpace(address) OrElse port <= 0 OrElse port > 65535 Then
            message = "اكتب عنوان الجهاز ومنفذه أولاً." : Return False
        End If
        address = address.Trim()
        Dim endpoint = address & ":" & port.ToString(CultureInfo.InvariantCulture)
        ' If a client-mode receiver already holds a live connection to the same address and port,
        ' success is reported without opening a second socket to the device.
        SyncLock gate
            Dim existing = listeners.Values.FirstOrDefault(Function(l) l.ConnectsToDevice AndAlso l.Port = port AndAlso
                String.Equals(l.DeviceAddress, address, StringComparison.OrdinalIgnoreCase) AndAlso l.IsConnected)
            If existing IsNot Nothing Then
                message = "سيلا متصل الآن بالجهاز " & endpoint & " (" & existing.InstrumentName & ")."
                Return True
            End If
        End SyncLock
        ' Otherwise this is a bare TCP connect with nothing written. The socket is closed when the
        ' Using block ends.
        Using client As New TcpClient()
            Try
                Dim watchTask = client.BeginConnect(address, port, Nothing, Nothing)
                ' WaitOne returns False when the connect has not finished within 3 seconds.
                If Not watchTask.AsyncWaitHandle.WaitOne(TimeSpan.FromSeconds(3)) Then
                    message = "الجهاز " & endpoint & " لم يرد خلال 3 ثوانٍ. تأكد أن الكمبيوتر يرى الجهاز على الشبكة (ping) وأن الكابل والعنوان صحيحان." : Return False
                End If
                ' EndConnect rethrows a refused or failed connect as a SocketException, which the
                ' first Catch turns into advice text.
                client.EndConnect(watchTask)
                message = "الجهاز " & endpoint & " يقبل الاتصال. احفظ الإعداد مع تفعيل الاستقبال." : Return True
            Catch ex As SocketException
                message = "تعذر الاتصال بالجهاز " & endpoint & ": " & DescribeSocketError(ex.SocketErrorCode) : Return False
            Catch ex As Exception
                message = "تعذر الاتصال بالجهاز " & endpoint & ": " & ex.Message : Return False
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Maps refused, unreachable and timed-out errors to advice; any other code comes back as its
    ''' enum name. ConnectLoop also uses it.
    ''' </summary>
    Friend Shared Function DescribeSocketError(code As SocketError) As String
        Select Case code
            Case SocketError.ConnectionRefused
                Return "الجهاز رفض الاتصال؛ تأكد من المنفذ (5100 في BC-20) واختيار Network port comm. على الجهاز."
            Case SocketError.NetworkUnreachable, SocketError.HostUnreachable
                Return "الكمبيوتر لا يصل إلى الجهاز على الشبكة؛ افحص الكابل والعنوان وأن الجهازين على الشبكة نفسها."
            Case SocketError.TimedOut
                Return "الجهاز لم يرد في الوقت المحدد."
            Case Else
                Return code.ToString()
        End Select
    End Function

    ''' <summary>يُعاد تشغيل دوائر الاستقبال بعد تغيير أي جهاز في الشاشة.</summary>
    Public Shared Sub Refresh()
        Dim currentConnection As String
        Dim currentService As Boolean
        ' Mode and connection are read under the lock, but the start path is called after
        ' releasing it, because Start takes the lock itself only around the dictionary update.
        SyncLock gate
            currentConnection = connectionScope
            currentService = ServiceMode
        End SyncLock
        ' Does nothing until some start path or StartWatch has recorded a connection string.
        If currentConnection.Length = 0 Then Return
        If currentService Then StartForService(currentConnection) Else StartForThisMachine(currentConnection)
    End Sub

    ''' <summary>
    ''' Replaces any earlier timer. The first tick comes after WatchEvery, not at once.
    ''' </summary>
    Public Shared Sub StartWatch(connectionString As String, forService As Boolean)
        If String.IsNullOrWhiteSpace(connectionString) Then Return
        SyncLock gate
            connectionScope = connectionString : watchService = forService
            ' Disposing the old timer stops its future callbacks, so two timers never run side by
            ' side.
            If watch IsNot Nothing Then watch.Dispose()
            watch = New System.Threading.Timer(AddressOf WatchTick, Nothing, WatchEvery, WatchEvery)
        End SyncLock
    End Sub

    Public Shared Sub StopWatch()
        SyncLock gate
            If watch IsNot Nothing Then watch.Dispose()
            watch = Nothing
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns True only when a settings row exists with a SystemType other than 6. A missing row,
    ''' a null value or any error gives False, so in doubt the watch keeps running.
    ''' </summary>
    Private Shared Function KnownNotMedical(connectionString As String) As Boolean
        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                Using command As New SqlClient.SqlCommand("SELECT TOP(1) ISNULL(SystemType,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", connection)
                    Dim value = command.ExecuteScalar()
                    If value Is Nothing OrElse Convert.IsDBNull(value) Then Return False
                    Return Convert.ToInt32(value, CultureInfo.InvariantCulture) <> 6
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Shared Sub WatchTick(state As Object)
        ' Exchange returns the previous value. A value of 1 means an earlier tick is still inside
        ' Start, so this tick returns without touching the flag.
        If Interlocked.Exchange(watchBusy, 1) = 1 Then Return
        Try
            Dim savedScope As String
            Dim forService As Boolean
            SyncLock gate
                ' StopWatch may have run after this callback was queued. A cleared timer means the
                ' tick must do nothing.
                If watch Is Nothing Then Return
                savedScope = connectionScope : forService = watchService
            End SyncLock
            ' The Return statements inside this Try still pass through Finally, so the busy flag
            ' is always cleared.
            If savedScope.Length = 0 Then Return
            If Not forService Then
                Using connection As New SqlClient.SqlConnection(savedScope)
                    ' In desktop mode a blocked company link skips this tick quietly. The timer
                    ' keeps running, so a later tick tries again.
                    If SilaCompanyLinkState.Blocks(connection) Then Return
                End Using
            End If
            ' إيقاف واحد يمنع إعادة تشغيل الاستقبال كل دقيقة لشركة ليست طبية.
            If Not forService AndAlso KnownNotMedical(savedScope) Then
                ' Stop closes the receivers but leaves the timer. StopWatch below then ends the
                ' periodic retries for this non-medical company.
                [Stop]()
                LastState = "الشركة ليست نشاطًا طبيًا؛ لا استماع للأجهزة."
                StopWatch()
                Return
            End If
            If forService Then
                StartForService(savedScope)
            Else
                Using connection As New SqlClient.SqlConnection(savedScope)
                    If SilaCompanyLinkState.Blocks(connection) Then Return
                End Using
                StartForThisMachine(savedScope)
            End If
        Catch
        Finally
            Interlocked.Exchange(watchBusy, 0)
        End Try
    End Sub

    ''' <summary>ملخص متعدد الأسطر لإدخاله في status.txt (تقرأه واجهة الإدارة لكل شركة).</summary>
    Public Shared Function StatusLine() As String
        ' Produces the LastState line followed by one bullet line per receiver in port order. Each
        ' bullet shows the name, mode with address or port, state, optional detail, last message
        ' time and message count. ExtractServiceLines relies on the same prefix and bullet
        ' constants.
        Dim builder As New StringBuilder()
        builder.Append(StatusPrefix).Append(LastState)
        For Each item In Describe()
            builder.AppendLine()
            builder.Append(StatusBullet).Append(item.InstrumentName).Append(" — ")
            builder.Append(If(item.ConnectsToDevice, "يتصل بـ " & item.DeviceAddress & ":", "منفذ "))
            builder.Append(item.Port.ToString(CultureInfo.InvariantCulture)).Append(": ").Append(item.State)
            If item.Detail.Length > 0 Then builder.Append(" — ").Append(item.Detail)
            ' The last message time is local time taken from DateTime.Now, formatted the same way
            ' in every culture.
            builder.Append(" — آخر رسالة ").Append(If(item.LastMessageAt.HasValue, item.LastMessageAt.Value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), "لا يوجد"))
            builder.Append(" — رسائل: ").Append(item.MessagesReceived.ToString(CultureInfo.InvariantCulture))
        Next
        Return builder.ToString()
    End Function

    ''' <summary>يستخرج من ملخص الخدمة (workers.json) أسطر أجهزة المختبر لعرضها في واجهة الإدارة.</summary>
    Public Shared Function ExtractServiceLines(workersJson As String) As List(Of String)
        Dim lines As New List(Of String)()
        Dim inside As Boolean = False
        ' Null input becomes empty, and CRLF is normalized to LF before splitting.
        For Each line In (If(workersJson, "")).Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
            If line.StartsWith(StatusPrefix, StringComparison.Ordinal) Then
                inside = True
                lines.Add(line)
            ElseIf inside AndAlso line.StartsWith(StatusBullet, StringComparison.Ordinal) Then
                lines.Add(line)
            ElseIf inside Then
                ' Only the first block is taken: the prefix line plus the bullet lines right after
                ' it, ending at the first other line.
                Exit For
            End If
        Next
        Return lines
    End Function

    ''' <summary>إغلاق كل المستمعين وتحرير المنافذ.</summary>
    Public Shared Sub [Stop]()
        ' Disposes every receiver, freeing their ports, and clears the dictionary. The connection
        ' scope and watch timer are left as they were, so Refresh or a tick can start again.
        SyncLock gate
            For Each listener In listeners.Values
                listener.Dispose()
            Next
            listeners.Clear()
            scope = ""
            LastState = "متوقف"
        End SyncLock
    End Sub

    Public Shared Function Describe() As List(Of LabDeviceListenerStatus)
        SyncLock gate
            ' Status snapshots are taken under the lock and sorted by port, which fixes the bullet
            ' order in StatusLine.
            Return listeners.Values.Select(Function(l) l.Status()).OrderBy(Function(s) s.Port).ToList()
        End SyncLock
    End Function

    ''' <summary>العناوين على هذا الكمبيوتر على الشبكة الداخلية فقط (بدون المنفذ).</summary>
    Public Shared Function LocalAddresses() As List(Of String)
        Dim addresses As New List(Of String)()
        Try
            For Each address As IPAddress In Dns.GetHostAddresses(Dns.GetHostName())
                ' Keeps IPv4 addresses that are not loopback.
                If address.AddressFamily = AddressFamily.InterNetwork AndAlso Not IPAddress.IsLoopback(address) Then
                    addresses.Add(address.ToString())
                End If
            Next
        Catch ex As Exception
            ' A failure returns a list holding one message entry instead of throwing, so callers
            ' show it like an address.
            addresses.Add("تعذر قراءة العناوين: " & ex.GetType().Name)
        End Try
        Return addresses
    End Function

    ''' <summary>اختبار أن المنفذ يعمل عملياً (لا يحجز المنفذ: تستخدمه سيلا عند تشغيل الاستقبال).</summary>
    Public Shared Function IsPortFree(port As Integer) As Boolean
        ' Ports outside 1..65535 are rejected outright.
        If port <= 0 OrElse port > 65535 Then Return False
        SyncLock gate
            ' A port already bound by one of these receivers counts as usable, since a bind probe
            ' on it would fail even though this code owns it.
            If listeners.Values.Any(Function(l) l.Port = port AndAlso l.IsActive AndAlso Not l.ConnectsToDevice) Then Return True
        End SyncLock
        ' Otherwise the port is bound on all interfaces and released at once. A SocketException
        ' from the bind means it is taken or forbidden.
        Dim probe = New TcpListener(IPAddress.Any, port)
        Try
            probe.Start()
            Return True
        Catch ex As SocketException
            Return False
        Finally
            Try
                probe.Stop()
            Catch
            End Try
        End Try
    End Function

    ' ============================================================================
    '  جهاز/منفذ
    ' ============================================================================

    Private NotInheritable Class InstrumentListener
        Implements IDisposable

        ''' <summary>
        ''' IsDuplicate, IsActive and IsConnected compare against these texts. Any other state text,
        ''' such as not started, failed or stopped, matches none of them.
        ''' </summary>
        Private Const StateListening As String = "يستمع"
        Private Const StateConnected As String = "متصل بالجهاز"
        Private Const StateConnecting As String = "يحاول الاتصال"
        Private Const StateDuplicate As String = "منفذ مكرر"

        Private Shared Sub EnableKeepAlive(client As TcpClient)
            ' دون ping أو إرسال أي رمز، يثبت keepalive وقت انقطاع الشبكة فيُكشف انقطاع الجهاز.
            Try
                client.NoDelay = True
                client.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, True)
                ' Three unsigned 32-bit values: 1 turns keepalive on, 15000 ms of idle time before
                ' the first probe, 5000 ms between probes.
                Dim keepAlive(11) As Byte
                BitConverter.GetBytes(CUInt(1)).CopyTo(keepAlive, 0)
                BitConverter.GetBytes(CUInt(15000)).CopyTo(keepAlive, 4)
                BitConverter.GetBytes(CUInt(5000)).CopyTo(keepAlive, 8)
                ' Any failure here is ignored, so the connection proceeds without keepalive rather
                ' than being dropped.
                client.Client.IOControl(IOControlCode.KeepAliveValues, keepAlive, Nothing)
            Catch
            End Try
        End Sub

        Private Shared Sub ObserveQuietly(work As Task)
            ' Reading Exception in a fault-only continuation marks an abandoned connect task's
            ' error as observed, so it is not raised later as an unobserved task exception.
            work.ContinueWith(Sub(t)
                                 Dim ignoredError = t.Exception
                             End Sub, TaskContinuationOptions.OnlyOnFaulted)
        End Sub

        ''' <summary>
        ''' One token per receiver. Dispose cancels it, which ends the accept loop, the connect loop
        ''' and every open session.
        ''' </summary>
        Private ReadOnly cancellation As New CancellationTokenSource()
        Private ReadOnly encoding As Encoding
        Private listener As TcpListener
        Private state As String = "لم يبدأ"
        Private detail As String = ""
        ''' <summary>
        ''' Number of open sessions, changed only through Interlocked because sessions run on
        ''' separate tasks.
        ''' </summary>
        Private connections As Integer
        Private received As Long
        Private lastMessageAt As Date?

        Public ReadOnly ConnectionString As String
        Public ReadOnly InstrumentID As Long
        Public ReadOnly InstrumentName As String
        Public ReadOnly Port As Integer
        Public ReadOnly DeviceAddress As String
        Public ReadOnly BsProtocol As Boolean
        Public ReadOnly CharsetName As String

        Public Sub New(connectionString As String, instrumentId As Long, instrumentName As String,
                       port As Integer, charsetName As String, Optional deviceAddress As String = "",
                       Optional bsProtocol As Boolean = False)
            Me.ConnectionString = connectionString
            Me.InstrumentID = instrumentId
            Me.InstrumentName = instrumentName
            Me.Port = port
            ' An address made only of spaces trims to empty, which puts the receiver in local-port
            ' mode.
            Me.DeviceAddress = (If(deviceAddress, "")).Trim()
            Me.BsProtocol = bsProtocol
            Me.CharsetName = If(charsetName, "").Trim()
            Me.encoding = LabHl7Message.ResolveEncoding(charsetName)
        End Sub

        ''' <summary>
        ''' Leaves the receiver with no socket and a duplicate state. Start is not called for it, so
        ''' it stays passive until the next reconciliation disposes and recreates it.
        ''' </summary>
        Public Sub MarkDuplicate(ownerName As String)
            state = StateDuplicate
            detail = "المنفذ " & Port.ToString(CultureInfo.InvariantCulture) & " مستخدم أيضًا للجهاز «" & ownerName & "»؛ غيّر منفذ أحدهما."
            listener = Nothing
        End Sub

        Public ReadOnly Property IsDuplicate As Boolean
            Get
                Return state = StateDuplicate
            End Get
        End Property

        Public ReadOnly Property ConnectsToDevice As Boolean
            Get
                Return DeviceAddress.Length > 0
            End Get
        End Property

        ''' <summary>
        ''' Client mode counts as active while connecting or connected. Local mode needs both a
        ''' bound listener and the listening state.
        ''' </summary>
        Public ReadOnly Property IsActive As Boolean
            Get
                If ConnectsToDevice Then Return state = StateConnected OrElse state = StateConnecting
                Return listener IsNot Nothing AndAlso state = StateListening
            End Get
        End Property

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return state = StateConnected
            End Get
        End Property

        Private ReadOnly Property Endpoint As String
            Get
                Return DeviceAddress & ":" & Port.ToString(CultureInfo.InvariantCulture)
            End Get
        End Property

        ''' <summary>
        ''' Copies the current mutable fields into a new status object.
        ''' </summary>
        Public Function Status() As LabDeviceListenerStatus
            Return New LabDeviceListenerStatus() With {
                .InstrumentID = InstrumentID, .InstrumentName = InstrumentName, .Port = Port, .State = state,
                .Detail = detail, .DeviceAddress = DeviceAddress, .ConnectsToDevice = ConnectsToDevice,
                .LastMessageAt = lastMessageAt, .Connections = connections, .MessagesReceived = received
            }
        End Function

        ' --- بدء الاستماع ---------------------------------------------------------

        Public Sub Start()
            ' Client mode shows connecting at once and runs ConnectLoop in the background.
            If ConnectsToDevice Then
                state = StateConnecting : detail = "يتصل بالجهاز " & Endpoint
                Task.Run(Function() ConnectLoop())
                Return
            End If
            Try
                ' Binds on all interfaces with ReuseAddress set before Start. A bind failure below
                ' leaves listener as Nothing and a non-listening state, so IsActive turns false.
                listener = New TcpListener(IPAddress.Any, Port)
                listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
                listener.Start()
                state = StateListening
                detail = "بانتظار اتصال الجهاز على المنفذ " & Port.ToString(CultureInfo.InvariantCulture)
                Task.Run(Function() AcceptLoop())
            Catch ex As SocketException
                state = "تعذر الاستماع"
                detail = "المنفذ " & Port.ToString(CultureInfo.InvariantCulture) & " مشغول أو ممنوع (" & ex.SocketErrorCode.ToString() & ")."
                listener = Nothing
            Catch ex As Exception
                state = "تعذر الاستماع" : detail = ex.GetType().Name : listener = Nothing
            End Try
        End Sub


        Private Function Acknowledge(message As LabHl7Message, code As String, text As String) As String
            ' The protocol flag picks the builder.
            Return If(BsProtocol, LabHl7Message.BuildBsAck(message, code, text), LabHl7Message.BuildAck(message, code, text))
        End Function
        Private Shared Sub CloseQuietly(client As TcpClient)
            Try
                client.Close()
            Catch
            End Try
        End Sub

        ' --- الإغلاق --------------------------------------------------------------

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The token is cancelled first so loops see the request. Stopping the listener then
            ' makes a pending accept fail, and the loop exits through its exception handlers.
            Try : cancellation.Cancel() : Catch : End Try
            Try
                If listener IsNot Nothing Then listener.Stop()
            Catch
            End Try
            listener = Nothing
            state = "متوقف"
            cancellation.Dispose()
        End Sub

        ' --- مستمع قبول الاتصال (أجهزة تتصل بسيلا) --------------------------------
        Private Async Function AcceptLoop() As Task
            Dim token = cancellation.Token
            ' The loop also ends once listener is cleared by Dispose.
            Do While Not token.IsCancellationRequested AndAlso listener IsNot Nothing
                Dim client As TcpClient = Nothing
                Try
                    ' A stopped listener surfaces here as ObjectDisposedException or
                    ' InvalidOperationException, and both end the loop. A socket error while not
                    ' cancelled is recorded in detail and accepting goes on.
                    client = Await listener.AcceptTcpClientAsync().ConfigureAwait(False)
                Catch ex As ObjectDisposedException
                    Exit Do
                Catch ex As InvalidOperationException
                    Exit Do
                Catch ex As SocketException
                    If token.IsCancellationRequested Then Exit Do
                    detail = "خطأ قبول اتصال: " & ex.SocketErrorCode.ToString()
                End Try
                If client IsNot Nothing Then
                    ' Each accepted client is served on its own task without awaiting it, so
                    ' several devices can share one local port at once.
                    Task.Run(Function() ServeClient(client, token))
                End If
            Loop
        End Function

        ' --- مستمع اتصال سيلا بالجهاز (Client) ----------------------------------

        Private Async Function ConnectLoop() As Task
            Dim token = cancellation.Token
            Do While Not token.IsCancellationRequested
                Dim client As New TcpClient()
                Try
                    state = StateConnecting
                    Dim connectTask As Task = client.ConnectAsync(DeviceAddress, Port)
                    ' Races the connect against a 5-second delay. The delay observes the token, so
                    ' Dispose also ends the wait early.
                    Dim finished = Await Task.WhenAny(connectTask,
                        Task.Delay(TimeSpan.FromSeconds(5), token)).ConfigureAwait(False)
                    If finished IsNot connectTask Then
                        ' The losing connect is left to finish on its own. Its error is observed
                        ' and its socket closed.
                        ObserveQuietly(connectTask)
                        CloseQuietly(client)
                        If token.IsCancellationRequested Then Exit Do
                        detail = "الجهاز " & Endpoint & " لم يرد خلال 5 ثوانٍ؛ إعادة المحاولة خلال 10 ثوانٍ."
                    Else
                        Await connectTask.ConfigureAwait(False)
                        EnableKeepAlive(client)
                        state = StateConnected
                        ' The session is awaited, so client mode keeps one connection at a time.
                        ' When the device closes it, the loop waits 10 seconds and redials.
                        Await ServeClient(client, token).ConfigureAwait(False)
                        If token.IsCancellationRequested Then Exit Do
                        detail = "انقطع الاتصال بالجهاز " & Endpoint & "؛ إعادة المحاولة خلال 10 ثوانٍ."
                    End If
                Catch ex As OperationCanceledException
                    Exit Do
                Catch ex As ObjectDisposedException
                    Exit Do
                Catch ex As SocketException
                    CloseQuietly(client)
                    detail = "تعذر الاتصال بالجهاز " & Endpoint & ": " & DescribeSocketError(ex.SocketErrorCode)
                Catch ex As Exception
                    CloseQuietly(client)
                    detail = "تعذر الاتصال بالجهاز " & Endpoint & ": " & ex.GetType().Name
                End Try
                If token.IsCancellationRequested Then Exit Do
                state = StateConnecting
                Try
                    ' The pause between attempts can be cancelled, so Dispose does not wait out
                    ' the 10 seconds.
                    Await Task.Delay(TimeSpan.FromSeconds(10), token).ConfigureAwait(False)
                Catch ex As OperationCanceledException
                    Exit Do
                End Try
            Loop
        End Function

        ' --- جلسة جهاز -----------------------------------------------------------

        Private Async Function ServeClient(client As TcpClient, token As CancellationToken) As Task
            Dim remote As String = ""
            ' Reading the remote endpoint can throw on a socket that is already closed. The name
            ' then stays empty.
            Try : remote = If(client.Client.RemoteEndPoint Is Nothing, "?", client.Client.RemoteEndPoint.ToString()) : Catch : End Try
            Interlocked.Increment(connections)
            detail = If(ConnectsToDevice, "متصل بالجهاز " & Endpoint & "؛ بانتظار النتائج.", "متصل: " & remote)
            Try
                client.NoDelay = True
                ' No receive timeout, so an idle link waits for data indefinitely.
                client.ReceiveTimeout = 0
                Using client
                    Using stream As NetworkStream = client.GetStream()
                        Dim buffer(16383) As Byte
                        Dim payload As New MemoryStream()
                        Dim inside As Boolean = False
                        Do While Not token.IsCancellationRequested
                            Dim count As Integer
                            ' Cancelling closes the client, ending a pending read even if the
                            ' stream ignores the token. The registration is released after each
                            ' read.
                            Using registration = token.Register(Sub() CloseQuietly(client))
                                count = Await stream.ReadAsync(buffer, 0, buffer.Length, token).ConfigureAwait(False)
                            End Using
                            ' A zero-byte read means the peer closed the connection.
                            If count <= 0 Then Exit Do
                            For position As Integer = 0 To count - 1
                                Dim value As Byte = buffer(position)
                                ' Byte 11 opens a frame and discards any partial payload. Byte 28
                                ' closes an open frame, and bytes outside a frame are dropped.
                                ' Example: 11, 'A', 'B', 28, 13 gives payload "AB", and the
                                ' trailing 13 is ignored.
                                If value = 11 Then
                                    inside = True : payload.SetLength(0)
                                ElseIf value = 28 AndAlso inside Then
                                    inside = False
                                    Dim text = LabHl7Message.DecodePayload(payload.ToArray(), encoding, BsProtocol)
                                    payload.SetLength(0)
                                    ' The reply is awaited inside the byte loop, so replies go out
                                    ' in message order before later bytes of the same read are
                                    ' parsed.
                                    Await Respond(stream, remote, text).ConfigureAwait(False)
                                ElseIf inside AndAlso payload.Length < 4194304 Then
                                    payload.WriteByte(value)
                                End If
                            Next
                        Loop
                    End Using
                End Using
            Catch ex As OperationCanceledException
            Catch ex As IOException
            Catch ex As ObjectDisposedException
            Catch ex As Exception
                detail = "خطأ اتصال " & remote & ": " & ex.GetType().Name
            Finally
                ' Only a local-port receiver with no other open session resets its detail to the
                ' waiting text.
                Interlocked.Decrement(connections)
                If state = StateListening AndAlso connections = 0 Then detail = "انتهى اتصال " & remote & "؛ بانتظار اتصال جديد."
            End Try
        End Function

        Private Async Function Respond(stream As NetworkStream, remote As String, text As String) As Task
            Dim reply As String
            Try
                ' The ingest service stores the message. Its result supplies either a ready reply
                ' text or the code and text for an acknowledgment.
                Dim result = LabDeviceIngestService.Receive(ConnectionString, InstrumentID, remote, MachineName, text)
                Interlocked.Increment(received)
                lastMessageAt = DateTime.Now
                detail = "آخر رسالة " & lastMessageAt.Value.ToString("HH:mm:ss", CultureInfo.InvariantCulture) & " — " & result.Status
                reply = If(String.IsNullOrEmpty(result.ReplyText), Acknowledge(result.Message, result.AckCode, result.AckText), result.ReplyText)
            Catch ex As Exception
                detail = "تعذر حفظ رسالة: " & ex.GetType().Name
                Dim parsed As LabHl7Message = Nothing
                Dim parseError As String = ""
                ' Even when storing fails, the text is parsed so the error acknowledgment can be
                ' built from the incoming message.
                LabHl7Message.TryParse(text, parsed, parseError)
                reply = Acknowledge(parsed, "AE", "Sila could not store the message")
            End Try
            ' The reply is framed with the receiver's encoding, then written and flushed before
            ' the next frame is handled.
            Dim packet = LabHl7Message.Frame(reply, encoding)
            Await stream.WriteAsync(packet, 0, packet.Length).ConfigureAwait(False)
            Await stream.FlushAsync().ConfigureAwait(False)
        End Function
    End Class

End Class
