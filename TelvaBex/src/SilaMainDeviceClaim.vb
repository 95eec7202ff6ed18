' Works out a stable identifier for this machine and judges, from a snapshot of a company's
' main-device record, whether this device may claim the main-device role, must hand it over, or
' may run backups and the local web server. SilaMainDeviceIdentity supplies the fingerprint and
' machine name that callers compare against the snapshot. SilaMainDeviceClaimPolicy works only on
' the snapshot and a caller-supplied current UTC time, so it does no I/O of its own. Its text
' methods test readiness and ownership first, then liveness, to pick the status message.
Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Class SilaMainDeviceIdentity

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Cached after the first Compute call, so the registry is read and the hash is worked out at
    ''' most once per process unless TestOverride is set.
    ''' </summary>
    Private Shared _fingerprint As String

    ''' <summary>
    ''' When it is non-empty, it replaces the computed fingerprint on every read and leaves the
    ''' cached value untouched.
    ''' </summary>
    Friend Shared TestOverride As String

    Public Shared ReadOnly Property Fingerprint() As String
        Get
            If Not String.IsNullOrEmpty(TestOverride) Then Return TestOverride
            If _fingerprint Is Nothing Then
                _fingerprint = Compute()
            End If
            Return _fingerprint
        End Get
    End Property

    Public Shared ReadOnly Property MachineName() As String
        Get
            Dim n = Environment.MachineName
            ' Long names are cut to their first 64 characters, so a 70-character name comes back
            ' as its leading 64.
            If n.Length <= 64 Then Return n
            Return n.Substring(0, 64)
        End Get
    End Property

    Private Shared Function Compute() As String
        Dim guid As String = String.Empty
        Try
            ' The 64-bit registry view is opened so that a 32-bit process reads the same
            ' MachineGuid as a 64-bit one. Any exception leaves guid empty and falls through to
            ' the name-based value.
            Using baseKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                Using crypto = baseKey.OpenSubKey("SOFTWARE\Microsoft\Cryptography", False)
                    If crypto IsNot Nothing Then
                        guid = Convert.ToString(crypto.GetValue("MachineGuid", String.Empty))
                    End If
                End Using
            End Using
        Catch
        End Try

        If String.IsNullOrWhiteSpace(guid) Then
            ' The prefix keeps a name-based seed apart from any registry GUID, and uppercasing
            ' makes the seed independent of name casing.
            guid = "NAME:" & Environment.MachineName.ToUpperInvariant()
        End If

        Using sha = SHA256.Create()
            ' The fixed prefix and the trimmed, uppercased seed make the hash depend only on the
            ' GUID or name, not on its case or surrounding spaces.
            Dim hash = sha.ComputeHash(Encoding.UTF8.GetBytes("SILA-MAIN-DEVICE|" & guid.Trim().ToUpperInvariant()))
            ' Only the first 20 of the 32 hash bytes are used, giving 40 hex characters after the
            ' dashes are removed, so each fingerprint is "MD1-" plus 40 characters.
            Return "MD1-" & BitConverter.ToString(hash, 0, 20).Replace("-", String.Empty)
        End Using
    End Function

End Class

Public NotInheritable Class SilaMainDeviceHostMode
    Public Const Service As String = "service"
    Public Const Desktop As String = "desktop"
    Private Sub New()
    End Sub
End Class

Public NotInheritable Class SilaMainDeviceClaimSnapshot
    Public Property TableReady As Boolean
    Public Property MachineName As String = String.Empty
    Public Property DeviceFingerprint As String = String.Empty
    Public Property HostMode As String = String.Empty
    Public Property ServiceVersion As String = String.Empty
    Public Property LicenseKind As String = String.Empty
    Public Property Generation As Long
    Public Property ClaimedUtc As Date?
    Public Property LastHeartbeatUtc As Date?
    Public Property LeaseUntilUtc As Date?
    Public Property WorkersJson As String = String.Empty
    Public Property LastBackupUtc As Date?
    Public Property LastBackupState As String = String.Empty
    Public Property TakeoverRequestedBy As String = String.Empty
    Public Property TakeoverRequestedUtc As Date?
    ''' <summary>
    ''' Defaults to the local clock's UTC time when no value is filled in.
    ''' </summary>
    Public Property DatabaseUtcNow As Date = Date.UtcNow
End Class

Public NotInheritable Class SilaMainDeviceClaimPolicy

    Public Shared ReadOnly LeaseLength As TimeSpan = TimeSpan.FromSeconds(120)

    ''' <summary>
    ''' At one beat every 30 seconds, four heartbeats fall inside a single 120-second lease.
    ''' </summary>
    Public Shared ReadOnly HeartbeatEvery As TimeSpan = TimeSpan.FromSeconds(30)

    Public Shared ReadOnly AliveWindow As TimeSpan = TimeSpan.FromMinutes(3)

    Public Shared ReadOnly DroppedAfter As TimeSpan = TimeSpan.FromHours(24)

    ''' <summary>
    ''' Shorter than TakeoverReservedFor, so the requesting device may force a claim from second 75
    ''' while others stay blocked until second 120.
    ''' </summary>
    Public Shared ReadOnly ForcedTakeoverAfter As TimeSpan = TimeSpan.FromSeconds(75)

    Public Shared ReadOnly TakeoverReservedFor As TimeSpan = TimeSpan.FromSeconds(120)

    Private Sub New()
    End Sub

    Public Shared Function HasOwner(ByVal s As SilaMainDeviceClaimSnapshot) As Boolean
        Return s IsNot Nothing AndAlso s.TableReady AndAlso Not String.IsNullOrWhiteSpace(s.DeviceFingerprint)
    End Function

    Public Shared Function IsOwnedBy(ByVal s As SilaMainDeviceClaimSnapshot, ByVal fingerprint As String) As Boolean
        Return HasOwner(s) AndAlso String.Equals(s.DeviceFingerprint, fingerprint, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Alive needs both a lease that has not run out and a heartbeat no older than three minutes. A
    ''' lease extended without fresh heartbeats therefore does not count.
    ''' </summary>
    Public Shared Function IsAlive(ByVal s As SilaMainDeviceClaimSnapshot, ByVal nowUtc As Date) As Boolean
        Return HasOwner(s) AndAlso
               s.LeaseUntilUtc.HasValue AndAlso
               s.LeaseUntilUtc.Value >= nowUtc AndAlso
               s.LastHeartbeatUtc.HasValue AndAlso
               (nowUtc - s.LastHeartbeatUtc.Value) <= AliveWindow
    End Function

    ''' <summary>
    ''' A record with an owner but no heartbeat at all counts as dropped at once. Otherwise it is
    ''' dropped only after more than 24 hours of silence.
    ''' </summary>
    Public Shared Function IsDropped(ByVal s As SilaMainDeviceClaimSnapshot, ByVal nowUtc As Date) As Boolean
        Return HasOwner(s) AndAlso
               (Not s.LastHeartbeatUtc.HasValue OrElse (nowUtc - s.LastHeartbeatUtc.Value) > DroppedAfter)
    End Function

    Public Shared Function IsServiceAlive(ByVal s As SilaMainDeviceClaimSnapshot, ByVal nowUtc As Date) As Boolean
        Return IsAlive(s, nowUtc) AndAlso String.Equals(s.HostMode, SilaMainDeviceHostMode.Service, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function CanClaim(ByVal s As SilaMainDeviceClaimSnapshot,
                                    ByVal fingerprint As String,
                                    ByVal mode As String,
                                    ByVal nowUtc As Date) As Boolean
        ' Fails closed when there is no snapshot, the table is not ready, or the caller has no
        ' fingerprint.
        If s Is Nothing OrElse Not s.TableReady OrElse String.IsNullOrWhiteSpace(fingerprint) Then Return False

        Dim leaseAlive As Boolean = s.LeaseUntilUtc.HasValue AndAlso s.LeaseUntilUtc.Value >= nowUtc
        ' A desktop host can never displace a service host while its lease runs, even on the same
        ' device.
        If String.Equals(mode, SilaMainDeviceHostMode.Desktop, StringComparison.OrdinalIgnoreCase) AndAlso
           String.Equals(s.HostMode, SilaMainDeviceHostMode.Service, StringComparison.OrdinalIgnoreCase) AndAlso
           leaseAlive Then Return False

        ' Another device's pending takeover request blocks every other claimant for 120 seconds.
        Dim reservedByOther As Boolean = Not String.IsNullOrWhiteSpace(s.TakeoverRequestedBy) AndAlso
                                         Not String.Equals(s.TakeoverRequestedBy, fingerprint, StringComparison.OrdinalIgnoreCase) AndAlso
                                         s.TakeoverRequestedUtc.HasValue AndAlso
                                         (nowUtc - s.TakeoverRequestedUtc.Value) < TakeoverReservedFor
        If reservedByOther Then Return False

        ' Ownership is checked only after the blocking rules, so a free record, the caller's own
        ' record or an expired lease can be claimed at once.
        If Not HasOwner(s) Then Return True
        If IsOwnedBy(s, fingerprint) Then Return True
        If Not leaseAlive Then Return True

        ' With a live lease held by another device, the caller wins only through its own takeover
        ' request. For example, a request made at second 0 fails at second 60 and succeeds at
        ' second 80.
        Return String.Equals(s.TakeoverRequestedBy, fingerprint, StringComparison.OrdinalIgnoreCase) AndAlso
               s.TakeoverRequestedUtc.HasValue AndAlso
               (nowUtc - s.TakeoverRequestedUtc.Value) >= ForcedTakeoverAfter
    End Function

    ''' <summary>
    ''' The current owner should hand over whenever any other device has asked for a takeover,
    ''' whatever the age of that request.
    ''' </summary>
    Public Shared Function ShouldYield(ByVal s As SilaMainDeviceClaimSnapshot, ByVal fingerprint As String) As Boolean
        Return IsOwnedBy(s, fingerprint) AndAlso
               Not String.IsNullOrWhiteSpace(s.TakeoverRequestedBy) AndAlso
               Not String.Equals(s.TakeoverRequestedBy, fingerprint, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function BackupAllowed(ByVal licenseKind As String) As Boolean
        ' Only these two license kinds allow backups, compared case-insensitively. Null, empty or
        ' any other value returns False.
        Return String.Equals(licenseKind, "Perpetual", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(licenseKind, "Subscription", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function StateText(ByVal s As SilaMainDeviceClaimSnapshot, ByVal nowUtc As Date, ByVal myFingerprint As String) As String
        If s Is Nothing OrElse Not s.TableReady Then
            Return "سجل الجهاز الرئيسي غير جاهز؛ افتح الشركة مرة على الجهاز الرئيسي لتحديثها."
        End If
        If Not HasOwner(s) Then Return "لا يوجد جهاز رئيسي مسجّل لهذه الشركة."

        ' The owner is shown as this device when the fingerprints match, otherwise by its recorded
        ' machine name in quotes.
        Dim who As String = If(IsOwnedBy(s, myFingerprint), "هذا الجهاز", "«" & s.MachineName & "»")
        Dim how As String = If(String.Equals(s.HostMode, SilaMainDeviceHostMode.Service, StringComparison.OrdinalIgnoreCase), "خدمات سيلا", "البرنامج المفتوح")
        If IsAlive(s, nowUtc) Then Return "الجهاز الرئيسي: " & who & " — يعمل عبر " & how & "."

        ' The last heartbeat is shown in local time, or a fixed placeholder when none was
        ' recorded. The dropped check adds the longer-than-a-day wording.
        Dim since As String = If(s.LastHeartbeatUtc.HasValue, s.LastHeartbeatUtc.Value.ToLocalTime().ToString("yyyy/MM/dd HH:mm"), "غير معروف")
        If IsDropped(s, nowUtc) Then Return "الجهاز الرئيسي " & who & " متوقف منذ " & since & " (أكثر من يوم)."
        Return "الجهاز الرئيسي " & who & " متوقف منذ " & since & "."
    End Function

    Public Shared Function LocalWebServerRefusal(ByVal s As SilaMainDeviceClaimSnapshot,
                                                 ByVal nowUtc As Date,
                                                 ByVal myFingerprint As String) As String
        If s Is Nothing OrElse Not s.TableReady Then
            Return "سجل الجهاز الرئيسي غير جاهز لهذه الشركة؛ افتح الشركة مرة على الجهاز الرئيسي لتحديثها، ثم أعد المحاولة."
        End If
        If Not HasOwner(s) Then
            Return "لا يوجد جهاز رئيسي لهذه الشركة بعد، وخادم سيلا ويب المحلي يعمل على الجهاز الرئيسي وحده. اجعل هذا الجهاز هو الرئيسي من شاشة «الجهاز الرئيسي | خدمات سيلا» أولًا."
        End If
        ' An empty string means no refusal: the owning device may run the server whether or not
        ' its lease is alive.
        If IsOwnedBy(s, myFingerprint) Then Return String.Empty

        Dim message As String = "هذا الجهاز ليس الجهاز الرئيسي لهذه الشركة؛ الجهاز الرئيسي هو «" & s.MachineName &
                                "»، وخادم سيلا ويب المحلي يعمل عليه وحده."
        ' The hint about making this device the main one is added only when the current owner is
        ' not alive, because CanClaim would refuse while its lease holds.
        If Not IsAlive(s, nowUtc) Then
            message &= " الجهاز الرئيسي متوقف الآن؛ لنقل الخادم إلى هذا الجهاز اضغط «اجعله الرئيسي» في شاشة «الجهاز الرئيسي | خدمات سيلا»."
        End If
        Return message
    End Function

    Public Shared Function MainDeviceCaption(ByVal s As SilaMainDeviceClaimSnapshot, ByVal nowUtc As Date, ByVal myFingerprint As String) As String
        If s Is Nothing OrElse Not s.TableReady Then Return "غير جاهز (افتح الشركة مرة لتحديثها)"
        If Not HasOwner(s) Then Return "لا يوجد جهاز رئيسي لهذه الشركة"

        ' A short caption that reports only the running or stopped state. It leaves out the host
        ' mode and the last-heartbeat time that StateText adds.
        Dim how As String = If(IsAlive(s, nowUtc), "يعمل", "متوقف")
        If IsOwnedBy(s, myFingerprint) Then Return "هذا الجهاز (" & s.MachineName & ") — " & how
        Return "«" & s.MachineName & "» — " & how & " — هذا الجهاز ليس الرئيسي"
    End Function

End Class
