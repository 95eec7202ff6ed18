' Queues client failure reports to disk and sends them, plus a once-a-day device inventory, to a
' Velrato SQL endpoint through ZaldaTorSqlTransport. Start configures the shared identity,
' connection string and outbox folder once, hooks OnCaptured into the failure capture path, and
' starts a thread that waits a minute before importing older text diagnostics, flushing the outbox
' and reporting inventory. Each captured failure becomes a key=value ".diag" file named by its
' reference. A background sender then drains those files oldest first, deleting each one once the
' transport returns. The _sendBusy flag ensures only one flush runs at a time.
Option Strict On

Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' عميل تشخيصات Velrato على الجهاز: قناة الأخطاء ومخزون الجهاز.
''' الحقول (_outboxFolder, _identity, _connectionString) تُعيَّن مرة واحدة تحت StartSync ثم تُقرَأ بلا قفل من خيوط متعددة.
''' </summary>
Public NotInheritable Class VelratoClientDiagnosticsReporter
    Private Sub New()
    End Sub

    Private Const SettingsColumnName As String = "SendDiagnosticsToVelrato"
    Private Const OutboxFilePattern As String = "*.diag"
    Private Const StampFilePattern As String = "inventory-*.stamp"
    ''' <summary>
    ''' Applies to ".diag" files in EnsureOutboxCaps and to the number of files imported per
    ''' ImportPreviousDiagnostics run.
    ''' </summary>
    Private Const MaxOutboxFiles As Integer = 200
    ''' <summary>
    ''' Age limit for outbox files, inventory stamps, import stamps and importable source files,
    ''' compared against UTC write times.
    ''' </summary>
    Private Const OutboxRetentionDays As Integer = 7

    ''' <summary>
    ''' Set inside StartSync before the enabled check, so a disabled or headless-free but failed
    ''' Start is never retried in this process.
    ''' </summary>
    Private Shared _started As Boolean
    ''' <summary>
    ''' 0 = idle, 1 = a flush owns the outbox; only changed with Interlocked so two threads can't
    ''' both take it.
    ''' </summary>
    Private Shared _sendBusy As Integer
    Private Shared _connectionString As String
    Private Shared _identity As ZaldaTorDeviceIdentity
    Private Shared _outboxFolder As String
    Private Shared ReadOnly StartSync As New Object

    ''' <summary>
    ''' A missing row, missing column or DBNull counts as enabled; otherwise any non-zero number
    ''' enables, e.g. 0 -&gt; False, 2 -&gt; True.
    ''' </summary>
    Public Shared Function ResolveEnabled(settings As DataRow) As Boolean
        If settings Is Nothing OrElse Not settings.Table.Columns.Contains(SettingsColumnName) Then Return True
        If settings.IsNull(SettingsColumnName) Then Return True
        Return Convert.ToInt32(settings(SettingsColumnName), CultureInfo.InvariantCulture) <> 0
    End Function

    ''' <summary>
    ''' يفعّل النظام على الجهاز ويؤجل أول إرسال واستيراد المعلَّق لدقيقة واحدة كي لا يزاحم بدء التطبيق.
    ''' </summary>
    Public Shared Sub Start(activationConnectionString As String,
                            appCode As String,
                            activationCode As String,
                            legacyFingerprint As String,
                            clientVersion As String)
        Try
            ' العملية الصامتة لا ترسل تشخيصات.
            If SilaHeadlessCompanyHost.IsHeadless Then Return

            SyncLock StartSync
                If _started Then Return
                _started = True

                ' _started is already True here, so opting out leaves _identity Nothing, which
                ' makes every later enqueue, import and flush return early.
                If Not ResolveEnabled(ProgDr) Then Return

                Dim profile = ZaldaTorConnectionProfile.FromEnvironment(activationConnectionString)
                ' A Nothing connection string still lets failures queue to disk, but
                ' TryFlushOutbox and RunDailyInventory return without sending.
                _connectionString = If(profile.IsConfigured, profile.ConnectionString, Nothing)
                _identity = New ZaldaTorDeviceIdentity With {
                    .AppCode = appCode,
                    .ActivationCode = activationCode,
                    .DeviceFingerprint = SilaDeviceIdentity.AcceptedOr(legacyFingerprint),
                    .DeviceName = Environment.MachineName,
                    .ClientVersion = clientVersion
                }

                _outboxFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                             "TelvaBex", "Logs", "DiagnosticsOutbox")
                ' Created here because EnqueueRecord and EnsureOutboxCaps assume the folder path
                ' is set and writable.
                Directory.CreateDirectory(_outboxFolder)

                VelratoFailureDiagnostics.CapturedObserver = AddressOf OnCaptured
                ' نقل الرفض: أصدق مصدر لـ WA_RESOURCE_SEAT_REQUIRED والرقم يُشحن كما يظهر للمستخدم.
                VelratoWhatsAppFailureDiagnostics.SeatRefusalReporter =
                    Sub(diagnosticCode As String)
                        VelratoFailureDiagnostics.Capture(New InvalidOperationException(
                                                           "WA_RESOURCE_SEAT_REQUIRED"),
                                                       "WhatsApp.SeatRefused", diagnosticCode, Nothing)
                    End Sub

                ' The deferred work runs on its own background thread so Start returns at once and
                ' the thread can't keep the process alive.
                Dim t As New Threading.Thread(AddressOf DeferredStartWorker)
                t.IsBackground = True
                t.Name = "VelratoClientDiagnosticsReporter"
                t.Start()
            End SyncLock
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Kind comes from the stage argument, e.g. "Unhandled.ThreadException" -&gt; "Crash", anything
    ''' else -&gt; "Error", while Stage is read from the record's own "Stage=" line.
    ''' </summary>
    Friend Shared Function BuildPayload(record As SilaFailureRecord, stage As String, screenName As String) As SilaClientDiagnosticsPayload
        Dim text = If(record Is Nothing, String.Empty, record.Text)
        Dim payload As New SilaClientDiagnosticsPayload With {
            .Kind = If((If(stage, String.Empty)).StartsWith("Unhandled.", StringComparison.Ordinal), "Crash", "Error"),
            .Stage = Cap(FirstValue(text, "Stage"), 64),
            .ScreenName = Cap(screenName, 120)
        }
        Dim screen = FirstValue(text, "AffectedScreen")
        ' Only a form-like name such as "FrmOrders" overrides the active screen passed in;
        ' "Orders" or a longer name keeps the caller's value.
        If screen IsNot Nothing AndAlso Regex.IsMatch(screen, "\AFrm[A-Za-z0-9_]{1,100}\z") Then payload.ScreenName = screen

        Dim reference As Guid
        ' Only the 32-hex-digit "N" form parses; other forms leave Reference unset.
        If Guid.TryParseExact(If(record Is Nothing, Nothing, record.Reference), "N", reference) Then payload.Reference = reference

        Dim occurred As Date
        ' A missing or unparsable "Utc=" line falls back to the current UTC time.
        If Not Date.TryParse(FirstValue(text, "Utc"), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, occurred) Then occurred = Date.UtcNow
        payload.OccurredUtc = occurred

        Dim reasons As New List(Of String)
        ' Diagnostic values come before Reason values, e.g. "Diagnostic=A" and "Reason=B;note"
        ' join to "A;B", since CollectValues drops text after ';'.
        CollectValues(text, "Diagnostic", reasons)
        CollectValues(text, "Reason", reasons)
        payload.ReasonCodes = Cap(String.Join(";", reasons.ToArray()), 400)

        Dim exceptionTypes As New List(Of String)
        CollectIndexedValues(text, "Exception[", exceptionTypes)
        ' Repeated types are dropped keeping first order, e.g. X, Y, X -> "X>Y".
        payload.ExceptionTypes = Cap(String.Join(">", DistinctInOrder(exceptionTypes).ToArray()), 400)

        Dim frames As New List(Of String)
        CollectValues(text, "At", frames)
        payload.Frames = Cap(String.Join(">", frames.ToArray()), 2000)

        Dim sqlNumbers As New List(Of String)
        CollectValues(text, "SqlNumber", sqlNumbers)
        Dim number As Integer
        ' Only the first SqlNumber line is used; a non-integer leaves SqlNumber unset.
        If sqlNumbers.Count > 0 AndAlso Integer.TryParse(sqlNumbers(0), NumberStyles.Integer, CultureInfo.InvariantCulture, number) Then
            payload.SqlNumber = number
        End If
        Return payload
    End Function

    ''' <summary>
    ''' Writes one key=value line per field through AppendKeyValue; SqlNumber is written only when
    ''' present, and DeserializePayload reads this format back.
    ''' </summary>
    Friend Shared Function SerializePayload(payload As SilaClientDiagnosticsPayload) As String
        Dim text As New StringBuilder
        AppendKeyValue(text, "Reference", payload.Reference.ToString("D", CultureInfo.InvariantCulture))
        AppendKeyValue(text, "OccurredUtc", payload.OccurredUtc.ToString("O", CultureInfo.InvariantCulture))
        AppendKeyValue(text, "Kind", payload.Kind)
        AppendKeyValue(text, "Stage", payload.Stage)
        AppendKeyValue(text, "ReasonCodes", payload.ReasonCodes)
        If payload.SqlNumber.HasValue Then
            AppendKeyValue(text, "SqlNumber", payload.SqlNumber.Value.ToString(CultureInfo.InvariantCulture))
        End If
        AppendKeyValue(text, "ExceptionTypes", payload.ExceptionTypes)
        AppendKeyValue(text, "Frames", payload.Frames)
        AppendKeyValue(text, "ScreenName", payload.ScreenName)
        Return text.ToString()
    End Function

    ''' <summary>
    ''' Returns Nothing for empty text, a missing Reference or OccurredUtc, or any exception, which
    ''' TryFlushOutbox treats as a file to delete.
    ''' </summary>
    Friend Shared Function DeserializePayload(text As String) As SilaClientDiagnosticsPayload
        Try
            If String.IsNullOrEmpty(text) Then Return Nothing
            Dim payload As New SilaClientDiagnosticsPayload
            Dim values As New Dictionary(Of String, String)(StringComparer.Ordinal)
            For Each line In text.Split(ControlChars.Lf)
                Dim entry = line.TrimEnd(ControlChars.Cr)
                Dim separatorIndex = entry.IndexOf("="c)
                ' Lines without '=' or starting with '=' are skipped; a repeated key keeps its
                ' last value.
                If separatorIndex > 0 Then values(entry.Substring(0, separatorIndex)) = entry.Substring(separatorIndex + 1)
            Next

            Dim reference As Guid
            ' Guid.TryParse accepts the "D" form written by SerializePayload.
            If Not Guid.TryParse(GetKeyValue(values, "Reference"), reference) Then Return Nothing
            payload.Reference = reference

            Dim occurred As Date
            If Not Date.TryParse(GetKeyValue(values, "OccurredUtc"), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, occurred) Then Return Nothing
            payload.OccurredUtc = occurred

            Dim kind = GetKeyValue(values, "Kind")
            ' A missing Kind defaults to "Error"; other missing text fields stay Nothing.
            payload.Kind = If(String.IsNullOrEmpty(kind), "Error", kind)
            payload.Stage = GetKeyValue(values, "Stage")
            payload.ReasonCodes = GetKeyValue(values, "ReasonCodes")
            payload.ExceptionTypes = GetKeyValue(values, "ExceptionTypes")
            payload.Frames = GetKeyValue(values, "Frames")
            payload.ScreenName = GetKeyValue(values, "ScreenName")

            Dim number As Integer
            If Integer.TryParse(GetKeyValue(values, "SqlNumber"), NumberStyles.Integer, CultureInfo.InvariantCulture, number) Then payload.SqlNumber = number
            Return payload
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each probe has its own Try so one failing WMI query, drive or registry read leaves only its
    ''' fields at their defaults.
    ''' </summary>
    Friend Shared Function CollectInventory() As SilaClientDeviceInventory
        Dim inventory As New SilaClientDeviceInventory()

        Try
            Using searcher As New Management.ManagementObjectSearcher("SELECT Name, NumberOfCores FROM Win32_Processor")
                For Each processor As Management.ManagementObject In searcher.Get()
                    inventory.CpuModel = Cap(Convert.ToString(processor("Name"), CultureInfo.InvariantCulture).Trim(), 120)
                    Dim cores As Integer
                    If Integer.TryParse(Convert.ToString(processor("NumberOfCores"), CultureInfo.InvariantCulture), cores) Then inventory.Cores = cores
                    ' Only the first processor instance is read.
                    Exit For
                Next
            End Using
        Catch
        End Try

        Try
            Using searcher As New Management.ManagementObjectSearcher("SELECT TotalPhysicalMemory FROM Win32_ComputerSystem")
                For Each computerSystem As Management.ManagementObject In searcher.Get()
                    Dim bytes As Long
                    If Long.TryParse(Convert.ToString(computerSystem("TotalPhysicalMemory"), CultureInfo.InvariantCulture), bytes) Then
                        ' Rounded to whole MiB, e.g. 17179869184 bytes -> 16384.
                        inventory.MemoryMb = CInt(bytes / 1048576.0)
                    End If
                    Exit For
                Next
            End Using
        Catch
        End Try

        Try
            Using searcher As New Management.ManagementObjectSearcher("SELECT Caption, Version, BuildNumber FROM Win32_OperatingSystem")
                For Each os As Management.ManagementObject In searcher.Get()
                    Dim caption = Convert.ToString(os("Caption"), CultureInfo.InvariantCulture).Trim()
                    Dim version = Convert.ToString(os("Version"), CultureInfo.InvariantCulture).Trim()
                    Dim build = Convert.ToString(os("BuildNumber"), CultureInfo.InvariantCulture).Trim()
                    Dim osText = caption
                    If version.Length > 0 Then osText &= " (" & version & If(build.Length > 0, "." & build, String.Empty) & ")"
                    inventory.OsVersion = Cap(osText, 80)
                    Exit For
                Next
            End Using
        Catch
        End Try

        Try
            Dim windowsDrive = New DriveInfo(Path.GetPathRoot(Environment.SystemDirectory))
            If windowsDrive.IsReady Then
                ' Integer division truncates to whole GiB, e.g. 500000000000 bytes -> 465.
                inventory.DiskTotalGb = CInt(windowsDrive.TotalSize \ 1073741824L)
                inventory.DiskFreeGb = CInt(windowsDrive.AvailableFreeSpace \ 1073741824L)
            End If
        Catch
        End Try

        Try
            Using item = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full")
                Dim release As Integer
                If item IsNot Nothing AndAlso
                   Integer.TryParse(Convert.ToString(item.GetValue("Release"), CultureInfo.InvariantCulture),
                                    NumberStyles.Integer, CultureInfo.InvariantCulture, release) Then
                    inventory.DotNetVersion = DotNetReleaseVersion(release)
                End If
            End Using
        Catch
        End Try

        Try
            inventory.ScreenDpi = ReadScreenDpi()
        Catch
        End Try

        Return inventory
    End Function

    ''' <summary>
    ''' Installed as CapturedObserver; a send is only queued when the record was actually written to
    ''' the outbox.
    ''' </summary>
    Private Shared Sub OnCaptured(record As SilaFailureRecord, stage As String)
        If EnqueueRecord(record, stage, SafeActiveScreenName()) Then QueueSend()
    End Sub

    ''' <summary>
    ''' Returns False when Start didn't configure an identity, or the record or its reference is
    ''' missing, or writing fails.
    ''' </summary>
    Private Shared Function EnqueueRecord(record As SilaFailureRecord, stage As String, screen As String) As Boolean
        Try
            If _identity Is Nothing OrElse record Is Nothing OrElse String.IsNullOrWhiteSpace(record.Reference) Then Return False
            Dim payload = BuildPayload(record, stage, screen)
            ' Pruning runs before the write, so the folder can briefly hold one file over
            ' MaxOutboxFiles until the next call.
            EnsureOutboxCaps()
            ' The file name is the reference, so a second capture with the same reference
            ' overwrites the first instead of adding a file.
            File.WriteAllText(Path.Combine(_outboxFolder, payload.Reference.ToString("N", CultureInfo.InvariantCulture) & ".diag"),
                              SerializePayload(payload), New UTF8Encoding(False))
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies recent "Velrato diagnostic /" text files from the log folders (or the given folders)
    ''' into the outbox, using per-reference import stamps so each file is imported once.
    ''' </summary>
    Friend Shared Sub ImportPreviousDiagnostics(Optional sourceFolders As IEnumerable(Of String) = Nothing)
        Try
            If _identity Is Nothing OrElse String.IsNullOrWhiteSpace(_outboxFolder) Then Return
            Dim folders = If(sourceFolders,
                              CType({Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                                  "TelvaBex", "Logs", "Diagnostics"),
                                     Path.Combine(Path.GetTempPath(), "TelvaBex", "Diagnostics")}, IEnumerable(Of String)))
            Dim imported As Integer
            For Each folderPath As String In folders
                If Not Directory.Exists(folderPath) Then Continue For
                For Each sourceFile As FileInfo In New DirectoryInfo(folderPath).EnumerateFiles("*.txt", SearchOption.TopDirectoryOnly)
                    ' Counts only successful imports across all folders, so at most MaxOutboxFiles
                    ' are enqueued per run.
                    If imported >= MaxOutboxFiles Then Return
                    If sourceFile.LastWriteTimeUtc < Date.UtcNow.AddDays(-OutboxRetentionDays) Then Continue For
                    ' Files over 512 KiB and reparse points are skipped before reading.
                    If sourceFile.Length > 524288L OrElse (sourceFile.Attributes And FileAttributes.ReparsePoint) <> 0 Then Continue For
                    Dim text = File.ReadAllText(sourceFile.FullName, Encoding.UTF8)
                    If Not text.StartsWith("Velrato diagnostic /", StringComparison.Ordinal) Then Continue For
                    Dim reference As Guid
                    If Not Guid.TryParseExact(FirstValue(text, "Reference"), "N", reference) OrElse reference = Guid.Empty Then Continue For
                    Dim stampPath = Path.Combine(_outboxFolder, "import-" & reference.ToString("N") & ".stamp")
                    If File.Exists(stampPath) Then Continue For
                    Dim stage = FirstValue(text, "Stage")
                    If stage Is Nothing OrElse Not Regex.IsMatch(stage, "\A[A-Za-z0-9_.]{1,64}\z") Then Continue For
                    If EnqueueRecord(New SilaFailureRecord With {.Reference = reference.ToString("N"), .Text = text}, stage, String.Empty) Then
                        ' The stamp is written only after a successful enqueue, so a failed
                        ' enqueue is retried on the next run.
                        File.WriteAllText(stampPath, Date.UtcNow.ToString("O", CultureInfo.InvariantCulture), New UTF8Encoding(False))
                        imported += 1
                    End If
                Next
            Next

            ' Import stamps aren't matched by EnsureOutboxCaps' patterns, so they are aged out
            ' here after the retention period.
            For Each stale As FileInfo In New DirectoryInfo(_outboxFolder).EnumerateFiles("import-*.stamp")
                If stale.LastWriteTimeUtc < Date.UtcNow.AddDays(-OutboxRetentionDays) Then DeleteQuietly(stale.FullName)
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The 60-second delay keeps the first import and flush away from application start-up.
    ''' </summary>
    Private Shared Sub DeferredStartWorker()
        Try
            Threading.Thread.Sleep(TimeSpan.FromSeconds(60))
        Catch
            Return
        End Try
        ' The same flag as QueueSend keeps this flush from running beside a sender thread.
        While Threading.Interlocked.CompareExchange(_sendBusy, 1, 0) <> 0
            ' Polls every 100 ms until any running SendWorker releases the flag.
            Threading.Thread.Sleep(100)
        End While
        Try
            ImportPreviousDiagnostics()
            TryFlushOutbox()
        Finally
            Threading.Interlocked.Exchange(_sendBusy, 0)
        End Try
        ' Runs after the flag is released, so new captures can queue a send while inventory is
        ' collected.
        RunDailyInventory()
    End Sub

    Private Shared Sub QueueSend()
        ' If a flush is already running the call just returns; the new file stays on disk and goes
        ' out with a later flush.
        If _identity Is Nothing OrElse Threading.Interlocked.CompareExchange(_sendBusy, 1, 0) <> 0 Then Return
        Dim t As New Threading.Thread(AddressOf SendWorker)
        t.IsBackground = True
        t.Name = "VelratoClientDiagnosticsSender"
        t.Start()
    End Sub

    Private Shared Sub SendWorker()
        Try
            ' The Finally releases the flag even if the flush throws, so later captures can start
            ' a sender.
            TryFlushOutbox()
        Finally
            Threading.Interlocked.Exchange(_sendBusy, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Sends outbox files oldest first by creation time, deleting each one the transport accepts,
    ''' and stops at the first transport exception or "LIMIT" so those files stay for a later flush.
    ''' </summary>
    Friend Shared Sub TryFlushOutbox()
        Try
            If _identity Is Nothing OrElse String.IsNullOrEmpty(_connectionString) Then Return
            Dim folder As New DirectoryInfo(_outboxFolder)
            If Not folder.Exists Then Return
            Dim files As New List(Of FileInfo)(folder.GetFiles(OutboxFilePattern))
            files.Sort(Function(a, b) a.CreationTimeUtc.CompareTo(b.CreationTimeUtc))
            For Each outboxFile In files
                Dim payload = DeserializePayload(File.ReadAllText(outboxFile.FullName, Encoding.UTF8))
                If payload Is Nothing Then
                    DeleteQuietly(outboxFile.FullName)
                    Continue For
                End If
                Dim resultCode As String = Nothing
                If Not TrySendReport(payload, resultCode) Then Return
                If String.Equals(resultCode, "LIMIT", StringComparison.OrdinalIgnoreCase) Then Return
                ' Any result other than "LIMIT", even an unexpected code, removes the file.
                DeleteQuietly(outboxFile.FullName)
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reports inventory at most once per UTC day, marked by an "inventory-yyyyMMdd.stamp" file
    ''' written only when the transport answers "OK".
    ''' </summary>
    Friend Shared Sub RunDailyInventory()
        Try
            If _identity Is Nothing OrElse String.IsNullOrEmpty(_connectionString) Then Return
            Dim stampName = "inventory-" & Date.UtcNow.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & ".stamp"
            Dim stampPath = Path.Combine(_outboxFolder, stampName)
            If File.Exists(stampPath) Then Return
            If String.Equals(ZaldaTorSqlTransport.ReportDeviceInventory(_connectionString, _identity, CollectInventory()),
                             "OK", StringComparison.OrdinalIgnoreCase) Then
                File.WriteAllText(stampPath, stampName, New UTF8Encoding(False))
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' True means the transport call returned without throwing, whatever code it gave; False leaves
    ''' the file for a retry.
    ''' </summary>
    Private Shared Function TrySendReport(payload As SilaClientDiagnosticsPayload, ByRef resultCode As String) As Boolean
        Try
            resultCode = ZaldaTorSqlTransport.ReportDiagnostic(_connectionString, _identity, payload)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the form only when already on its UI thread; otherwise, or on any error, returns
    ''' Nothing, which Cap turns into an empty screen name.
    ''' </summary>
    Private Shared Function SafeActiveScreenName() As String
        Try
            Dim activeForm = Form.ActiveForm
            If activeForm IsNot Nothing AndAlso Not activeForm.InvokeRequired Then Return activeForm.GetType().Name
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Deletes ".diag" files and inventory stamps older than the retention period, then trims the
    ''' oldest ".diag" files by creation time, e.g. 203 files -&gt; the 3 oldest are removed.
    ''' </summary>
    Private Shared Sub EnsureOutboxCaps()
        Dim folder As New DirectoryInfo(_outboxFolder)
        If Not folder.Exists Then Return
        Dim cutoff = Date.UtcNow.AddDays(-OutboxRetentionDays)
        Dim all As New List(Of FileInfo)
        all.AddRange(folder.GetFiles(OutboxFilePattern))
        all.AddRange(folder.GetFiles(StampFilePattern))
        For Each item In all
            If item.LastWriteTimeUtc < cutoff Then DeleteQuietly(item.FullName)
        Next
        Dim diag As New List(Of FileInfo)(folder.GetFiles(OutboxFilePattern))
        If diag.Count > MaxOutboxFiles Then
            diag.Sort(Function(a, b) a.CreationTimeUtc.CompareTo(b.CreationTimeUtc))
            For i = 0 To diag.Count - MaxOutboxFiles - 1
                DeleteQuietly(diag(i).FullName)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Errors are swallowed so a locked or vanished file doesn't stop a flush or prune.
    ''' </summary>
    Private Shared Sub DeleteQuietly(filePath As String)
        Try
            File.Delete(filePath)
        Catch
        End Try
    End Sub

    Private Declare Function GetDC Lib "user32.dll" (hWnd As IntPtr) As IntPtr
    Private Declare Function ReleaseDC Lib "user32.dll" (hWnd As IntPtr, hDC As IntPtr) As Integer
    Private Declare Function GetDeviceCaps Lib "gdi32.dll" (hdc As IntPtr, index As Integer) As Integer

    ''' <summary>
    ''' The screen device context is released in Finally even if GetDeviceCaps throws; a failed
    ''' GetDC returns no value.
    ''' </summary>
    Private Shared Function ReadScreenDpi() As Integer?
        Dim windowDc = GetDC(IntPtr.Zero)
        If windowDc = IntPtr.Zero Then Return Nothing
        Try
            Return GetDeviceCaps(windowDc, 88)
        Finally
            ReleaseDC(IntPtr.Zero, windowDc)
        End Try
    End Function

    ''' <summary>
    ''' Picks the first threshold the release number reaches, e.g. 528040 -&gt; "4.8", 461000 -&gt;
    ''' "4.7"; anything below the 4.5 threshold is reported as "4.0".
    ''' </summary>
    Private Shared Function DotNetReleaseVersion(release As Integer) As String
        Dim version As String
        If release >= 533320 Then
            version = "4.8.1"
        ElseIf release >= 528040 Then
            version = "4.8"
        ElseIf release >= 461808 Then
            version = "4.7.2"
        ElseIf release >= 461308 Then
            version = "4.7.1"
        ElseIf release >= 460798 Then
            version = "4.7"
        ElseIf release >= 394802 Then
            version = "4.6.2"
        ElseIf release >= 394254 Then
            version = "4.6.1"
        ElseIf release >= 393295 Then
            version = "4.6"
        ElseIf release >= 379893 Then
            version = "4.5.2"
        ElseIf release >= 378675 Then
            version = "4.5.1"
        ElseIf release >= 378389 Then
            version = "4.5"
        Else
            version = "4.0"
        End If
        Return Cap(version, 40)
    End Function

    ''' <summary>
    ''' Returns the first non-empty value for the key after CollectValues strips any ';' suffix, or
    ''' Nothing if there is none.
    ''' </summary>
    Private Shared Function FirstValue(text As String, key As String) As String
        Dim values As New List(Of String)
        CollectValues(text, key, values)
        If values.Count = 0 Then Return Nothing
        Return values(0)
    End Function

    ''' <summary>
    ''' Matches keys exactly and case-sensitively; a key line like "Reason=" with no value adds
    ''' nothing.
    ''' </summary>
    Private Shared Sub CollectValues(text As String, key As String, values As IList(Of String))
        For Each line In (If(text, String.Empty)).Split(ControlChars.Lf)
            Dim entry = line.TrimEnd(ControlChars.Cr)
            Dim separatorIndex = entry.IndexOf("="c)
            If separatorIndex <= 0 Then Continue For
            If Not String.Equals(entry.Substring(0, separatorIndex), key, StringComparison.Ordinal) Then Continue For
            Dim value = entry.Substring(separatorIndex + 1)
            Dim comment = value.IndexOf(";"c)
            If comment >= 0 Then value = value.Substring(0, comment)
            If value.Length > 0 Then values.Add(value)
        Next
    End Sub

    ''' <summary>
    ''' Collects values of keys shaped like "Exception[...]" whole, without the ';' truncation
    ''' CollectValues applies.
    ''' </summary>
    Private Shared Sub CollectIndexedValues(text As String, prefix As String, values As IList(Of String))
        For Each line In (If(text, String.Empty)).Split(ControlChars.Lf)
            Dim entry = line.TrimEnd(ControlChars.Cr)
            Dim separatorIndex = entry.IndexOf("="c)
            If separatorIndex <= 0 Then Continue For
            Dim entryKey = entry.Substring(0, separatorIndex)
            If Not entryKey.StartsWith(prefix, StringComparison.Ordinal) OrElse Not entryKey.EndsWith("]", StringComparison.Ordinal) Then Continue For
            Dim digits = entryKey.Substring(prefix.Length, entryKey.Length - prefix.Length - 1)
            For Each c As Char In digits
                If Not Char.IsDigit(c) Then Continue For
            Next
            Dim value = entry.Substring(separatorIndex + 1)
            If value.Length > 0 Then values.Add(value)
        Next
    End Sub

    ''' <summary>
    ''' Keeps the first occurrence of each value, compared ordinally.
    ''' </summary>
    Private Shared Function DistinctInOrder(values As IList(Of String)) As IList(Of String)
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        Dim ordered As New List(Of String)
        For Each value In values
            If seen.Add(value) Then ordered.Add(value)
        Next
        Return ordered
    End Function

    ''' <summary>
    ''' Nothing becomes an empty string; longer text keeps its first maximum characters, e.g.
    ''' "abcdef" with 4 -&gt; "abcd".
    ''' </summary>
    Private Shared Function Cap(value As String, maximum As Integer) As String
        Dim text = If(value, String.Empty)
        If text.Length <= maximum Then Return text
        Return text.Substring(0, maximum)
    End Function

    Private Shared Sub AppendKeyValue(text As StringBuilder, key As String, value As String)
        ' AppendLine ends with Environment.NewLine, whose CR DeserializePayload trims after
        ' splitting on LF.
        text.Append(key).Append("="c).AppendLine(If(value, String.Empty))
    End Sub

    Private Shared Function GetKeyValue(values As Dictionary(Of String, String), key As String) As String
        Dim value As String = Nothing
        If values.TryGetValue(key, value) Then Return value
        Return Nothing
    End Function

End Class
