Imports System.Collections.Concurrent
Imports System.IO
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32

''' <summary>The v2 hardware device identity. It is built from the BIOS UUID, the firmware serial,
''' the motherboard serial, the system-disk serial and the processor ID, with the machine GUID only as
''' a fallback, joined under a per-installation secret. A separate local anchor of hashed network-card
''' MACs, disk serial and UUID is used to detect cloned images. The composing logic is kept apart from
''' WMI collection so it can be tested without hardware.</summary>
Public NotInheritable Class SilaDeviceIdentity
    ''' <summary>The device value: the displayed serial and the canonical fingerprint.</summary>
    Public ReadOnly Hardware As String
    ''' <summary>Strong when at least one of the UUID, firmware, board or disk serials reads; Weak
    ''' otherwise.</summary>
    Public ReadOnly Quality As String
    ''' <summary>The labels of the values the device value was built from: the present ones, with the
    ''' machine GUID as the fallback when none of the strong values reads.</summary>
    Public ReadOnly Parts As IList(Of String)

    ''' <summary>The public marker of the v2 device value.</summary>
    Public Const Prefix As String = "S2-"
    ''' <summary>The fingerprint version sent with the v2 device value.</summary>
    Public Const FingerprintVersion As Byte = 4
    ''' <summary>The quality label of the strong device value.</summary>
    Public Const StrongQuality As String = "Strong"
    ''' <summary>The quality label of the weaker device value.</summary>
    Public Const WeakQuality As String = "Weak"

    ''' <summary>Counts the previous-fingerprint parameter of the licence lease procedure, which marks a
    ''' server that supports the v2 device value.</summary>
    Friend Const CapabilityQuery As String = "SELECT CONVERT(int,COUNT(*)) FROM sys.parameters WHERE object_id=OBJECT_ID(N'lic.usp_AgreementLease') AND name=N'@PreviousDeviceFingerprint'"

    Private Shared ReadOnly Gate As New Object()
    ''' <summary>
    ''' Kept apart from _current because Nothing is a valid memoised result, so a null check alone
    ''' would re-run the WMI reads on every call.
    ''' </summary>
    Private Shared _computed As Boolean
    Private Shared _current As SilaDeviceIdentity
    ''' <summary>
    ''' Set only by a resolve whose hardware reads all succeeded; RecordAccepted writes it to the
    ''' store, so it stays Nothing after a failed read.
    ''' </summary>
    Private Shared _lastAnchorCandidate As String
    ''' <summary>Last anchor verdict, kept for the support report.</summary>
    Private Shared _lastAnchorVerdict As AnchorVerdict = AnchorVerdict.Unknown
    ''' <summary>Servers confirmed to host the v2 capability.</summary>
    Private Shared ReadOnly SupportedServers As New ConcurrentDictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    Private Sub New(hardware As String, quality As String, parts As IList(Of String))
        Me.Hardware = hardware
        Me.Quality = quality
        Me.Parts = parts
    End Sub

    ' Values too poor to identify one machine, compared against the compacted upper-case value. The
    ' prefixed tokens are also prefix-matched below; the rest must match the compacted value exactly,
    ' so a longer real serial that merely starts with the same letters is kept.
    Private Shared ReadOnly Placeholders As New HashSet(Of String)(StringComparer.Ordinal) From {
        "TOBEFILLEDBYOEM", "DEFAULTSTRING", "SYSTEMSERIALNUMBER", "SYSTEMPRODUCTNAME", "BASEBOARDSERIALNUMBER",
        "CHASSISSERIALNUMBER", "NONE", "NA", "NOTSPECIFIED", "NOTAPPLICABLE", "NOTAVAILABLE", "OEM",
        "INVALID", "UNKNOWN", "NULL", "EMPTY", "DEFAULT", "SERIAL", "SERIALNUMBER", "0123456789",
        "123456789", "1234567890", "12345678", "ABCDEFGHIJ", "XXXXXXXXXX", "UNDEFINED",
        "03000200040005000006000700080009", "FFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF", "00000000000000000000000000000000"
    }

    ''' <summary>The installation's v2 device identity, or Nothing when no part of it can be read. It
    ''' is computed once per process from live WMI.</summary>
    ''' <remarks>Reading every part can take several seconds (each WMI query times out after eight
    ''' seconds), so call this from a background task, never the UI thread. The result is memoised, so
    ''' repeat calls are free.</remarks>
    Public Shared Function Current() As SilaDeviceIdentity
        SyncLock Gate
            ' All work runs under Gate, so concurrent first callers wait for one computation
            ' instead of each querying WMI.
            If Not _computed Then
                Try
                    _current = ReadThisDevice()
                Catch ex As Exception
                    Trace.WriteLine("Device identity unavailable: " & ex.GetType().Name)
                    _current = Nothing
                End Try

                ' Set after the Catch as well, so a failed computation is also memoised and
                ' Nothing is returned for the rest of the process without a retry.
                _computed = True
            End If

            Return _current
        End SyncLock
    End Function

    ''' <summary>The serial to show or report: the composed device value, falling back to a legacy
    ''' fingerprint only when no part of it can be read at all.</summary>
    Public Shared Function DisplaySerial(legacyFingerprint As String) As String
        Dim identity As SilaDeviceIdentity = SilaDeviceIdentity.Current()

        If identity IsNot Nothing Then
            Return identity.Hardware
        End If

        Return legacyFingerprint
    End Function

    ' A value shorter than four characters, an OEM filler, a single repeated character or a value of
    ' at least 70% zeros carries no serial and reads as empty.
    Friend Shared Function IsPlaceholder(value As String) As Boolean
        ' Compaction drops spaces and punctuation first, so "To Be Filled By O.E.M." becomes
        ' "TOBEFILLEDBYOEM" and matches the set.
        Dim text As String = CompactText(value)

        If text.Length < 4 Then
            Return True
        End If

        If Placeholders.Contains(text) Then
            Return True
        End If

        If text.StartsWith("TOBEFILLED", StringComparison.Ordinal) _
           OrElse text.StartsWith("DEFAULTSTRING", StringComparison.Ordinal) Then
            Return True
        End If

        ' A run of one character such as "000000000000" or "FFFF" is rejected whatever its length.
        If text.All(Function(c) c = text(0)) Then
            Return True
        End If

        ' Integer form of zeros/length >= 0.7: ten characters with seven zeros (70 >= 70) is a
        ' placeholder, while six zeros (60 < 70) is kept.
        Return text.Count(Function(c) c = "0"c) * 10 >= text.Length * 7
    End Function

    Private Shared Function CompactText(value As String) As String
        If value Is Nothing Then
            Return String.Empty
        End If

        Dim builder As New StringBuilder()
        Dim text As String = value.Trim().ToUpperInvariant()

        For i As Integer = 0 To text.Length - 1
            Dim ch As Char = text(i)

            If Char.IsLetterOrDigit(ch) Then
                builder.Append(ch)
            End If
        Next

        Return builder.ToString()
    End Function

    Private Shared Function Clean(value As String) As String
        If IsPlaceholder(value) Then
            Return String.Empty
        End If

        ' A placeholder, including Nothing, yields empty; otherwise a trailing dot is dropped, so
        ' "ABC123." and "abc123" both clean to "ABC123".
        Return value.Trim().TrimEnd("."c).Trim().ToUpperInvariant()
    End Function

    Friend Shared Function Format(text As String) As String
        Using sha As SHA256 = SHA256.Create()
            Dim hash() As Byte = sha.ComputeHash(Encoding.UTF8.GetBytes(text))
            Dim groups As New List(Of String)

            ' Only the first 16 of the 32 hash bytes are used: eight groups of four upper-case hex
            ' digits, so the result is always "S2-" plus 39 characters, 42 in all.
            For offset As Integer = 0 To 15 Step 2
                groups.Add(hash(offset).ToString("X2") & hash(offset + 1).ToString("X2"))
            Next

            Return Prefix & String.Join("-", groups)
        End Using
    End Function

    ''' <summary>Builds the device value from the cleaned hardware parts and the install secret. The
    ''' value is Strong when at least one of the UUID, firmware, board or disk serials reads; the machine
    ''' GUID joins the hash only when none of them does. It is pure given its inputs so it can be
    ''' unit-tested without WMI or the store.</summary>
    Friend Shared Function Compose(uuid As String, bios As String, board As String, cpu As String, disk As String, macs As IEnumerable(Of String), machineGuid As String, installSecret As Func(Of String)) As SilaDeviceIdentity
        Dim labels As New List(Of String)()

        Dim values As New List(Of KeyValuePair(Of String, String)) From {
            New KeyValuePair(Of String, String)("UUID", Clean(uuid)),
            New KeyValuePair(Of String, String)("BIOS", Clean(bios)),
            New KeyValuePair(Of String, String)("BASE", Clean(board)),
            New KeyValuePair(Of String, String)("DISK", Clean(disk))
        }

        ' Judged before CPU and GUID are added, so a readable processor ID alone never makes the
        ' value Strong.
        Dim strong As Boolean = values.Any(Function(pair) pair.Value.Length > 0)

        values.Add(New KeyValuePair(Of String, String)("CPU", Clean(cpu)))
        ' The machine GUID joins the hash only on Weak devices, so a reinstalled OS changes a
        ' Strong value only through the secret.
        If Not strong Then
            values.Add(New KeyValuePair(Of String, String)("GUID", Clean(machineGuid)))
        End If

        ' Both a missing delegate and a delegate returning Nothing count as no secret.
        Dim secret As String = If(installSecret Is Nothing, String.Empty, If(installSecret(), String.Empty))
        If secret.Length = 0 Then
            Trace.WriteLine("Device identity: no install secret; the value rests on the hardware values only.")
        End If

        values.Add(New KeyValuePair(Of String, String)("SECRET", secret))

        ' Every label is appended even with an empty value, so the hashed text depends on the
        ' label order and the version tag; changing either changes every device value, and none
        ' would then equal a stored accepted value.
        Dim text As New StringBuilder("SILA-DEVICE-4")

        For Each pair As KeyValuePair(Of String, String) In values
            text.Append(vbLf).Append(pair.Key).Append(">>").Append(pair.Value)

            If pair.Value.Length > 0 Then
                labels.Add(pair.Key)
            End If
        Next

        ' Reached only when every part and the secret are empty; SECRET counts as a label, so a
        ' secret alone still yields a Weak value.
        If labels.Count = 0 Then
            Return Nothing
        End If

        Return New SilaDeviceIdentity(Format(text.ToString()), If(strong, StrongQuality, WeakQuality), labels.AsReadOnly())
    End Function

    ''' <summary>Composes the local clone-detection anchor from the hashed MACs of the physical
    ''' network cards, the hashed system-disk serial and the hashed UUID. It does not depend on the
    ''' install secret.</summary>
    Friend Shared Function ComposeAnchor(macs As IEnumerable(Of String), disk As String, uuid As String) As String
        ' Compacted MACs must have exactly 12 characters, so "00-1A-2B-3C-4D-5E" becomes
        ' "001A2B3C4D5E"; all-zero or mostly-zero addresses are dropped, and sorting makes the
        ' anchor independent of adapter order.
        Dim macValues As List(Of String) = If(macs, Enumerable.Empty(Of String)()).Select(Function(mac) CompactText(mac)).Where(Function(mac) mac.Length = 12 AndAlso Not IsPlaceholder(mac)).Distinct().OrderBy(Function(mac) mac, StringComparer.Ordinal).Select(Function(mac) HashHex(mac)).ToList()

        ' The "A1" head is the format tag AnchorParts requires; an anchor without it is judged
        ' Unknown.
        Dim builder As New StringBuilder("A1")
        If macValues.Count > 0 Then
            builder.Append(";MAC=").Append(String.Join(",", macValues))
        End If

        Dim text As String = Clean(disk)
        If text.Length > 0 Then
            builder.Append(";DISK=").Append(HashHex(text))
        End If

        Dim uuidText As String = Clean(uuid)
        If uuidText.Length > 0 Then
            builder.Append(";UUID=").Append(HashHex(uuidText))
        End If

        Return builder.ToString()
    End Function

    ''' <summary>Judges how the stored anchor relates to the current readings: SameDevice when a
    ''' network card agrees, else when the disk agrees, else when only the UUID is comparable and
    ''' agrees; Clone when cards are comparable but none agrees; DiskOnlyMismatch when only a differing
    ''' disk is comparable; Unknown otherwise.</summary>
    Friend Shared Function JudgeAnchor(stored As String, currentMacs As IEnumerable(Of String), currentDisk As String, currentUuid As String) As AnchorVerdict
        ' An empty or unreadable stored anchor gives Unknown, never Clone, so a first run or a
        ' corrupt store does not mark a clone.
        Dim left As Tuple(Of HashSet(Of String), String, String) = AnchorParts(stored)

        If left Is Nothing Then
            Return AnchorVerdict.Unknown
        End If

        Dim right As Tuple(Of HashSet(Of String), String, String) = AnchorParts(ComposeAnchor(currentMacs, currentDisk, currentUuid))

        ' These flags mean both sides carry that part and it can be compared; they do not mean the
        ' values agree.
        Dim sameMac As Boolean = left.Item1.Count > 0 AndAlso right.Item1.Count > 0
        Dim sameDisk As Boolean = left.Item2.Length > 0 AndAlso right.Item2.Length > 0
        Dim sameUuid As Boolean = left.Item3.Length > 0 AndAlso right.Item3.Length > 0

        If Not sameMac AndAlso Not sameDisk AndAlso Not sameUuid Then
            Return AnchorVerdict.Unknown
        End If

        ' One shared card hash is enough, so adding or removing a card still counts as the same
        ' device.
        If sameMac AndAlso left.Item1.Overlaps(right.Item1) Then
            Return AnchorVerdict.SameDevice
        End If

        ' Checked before the Clone test, so a machine whose cards all changed but whose system
        ' disk matches is the same device.
        If sameDisk AndAlso String.Equals(left.Item2, right.Item2, StringComparison.Ordinal) Then
            Return AnchorVerdict.SameDevice
        End If

        ' The UUID decides only when neither cards nor disk can be compared; a differing disk with
        ' a comparable UUID falls through to Unknown.
        If Not sameMac AndAlso Not sameDisk AndAlso sameUuid AndAlso String.Equals(left.Item3, right.Item3, StringComparison.Ordinal) Then
            Return AnchorVerdict.SameDevice
        End If

        If sameMac Then
            ' A comparable card shows a different machine: the duplicated-image signature.
            Return AnchorVerdict.Clone
        End If

        If sameDisk AndAlso Not sameUuid Then
            Return AnchorVerdict.DiskOnlyMismatch
        End If

        Return AnchorVerdict.Unknown
    End Function

    Private Shared Function AnchorParts(anchor As String) As Tuple(Of HashSet(Of String), String, String)
        If String.IsNullOrWhiteSpace(anchor) Then
            Return Nothing
        End If

        ' Any part this reader does not know means a different or corrupt anchor: it is unknown, never
        ' a comparable one.
        Dim tokens As String() = anchor.Split(";"c)
        If tokens.Length < 1 OrElse tokens(0) <> "A1" Then
            Return Nothing
        End If

        Dim macs As New HashSet(Of String)(StringComparer.Ordinal)
        Dim diskPart As String = String.Empty
        Dim uuidPart As String = String.Empty

        For i As Integer = 1 To tokens.Length - 1
            Dim part As String = tokens(i)

            ' A repeated MAC part adds to the set, while a repeated DISK or UUID part keeps the
            ' last value.
            If part.StartsWith("MAC=", StringComparison.Ordinal) Then
                For Each mac As String In part.Substring(4).Split(","c)
                    If mac.Length > 0 Then
                        macs.Add(mac)
                    End If
                Next
            ElseIf part.StartsWith("DISK=", StringComparison.Ordinal) Then
                diskPart = part.Substring(5)
            ElseIf part.StartsWith("UUID=", StringComparison.Ordinal) Then
                uuidPart = part.Substring(5)
            Else
                Return Nothing
            End If
        Next

        Return New Tuple(Of HashSet(Of String), String, String)(macs, diskPart, uuidPart)
    End Function

    Private Shared Function HashHex(value As String) As String
        Using sha As SHA256 = SHA256.Create()
            ' Gives 64 upper-case hex digits without separators, which keeps commas and semicolons
            ' out of the anchor fields.
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(value))).Replace("-", "")
        End Using
    End Function

    Private Shared Function ReadThisDevice() As SilaDeviceIdentity
        ' Passed ByRef through every read and only ever set to True, so one failing part marks the
        ' whole reading as failed.
        Dim failed As Boolean = False

        Dim uuid As String = ReadWmi("SELECT UUID FROM Win32_ComputerSystemProduct", "UUID", failed)
        Dim bios As String = ReadWmi("SELECT SerialNumber FROM Win32_BIOS", "SerialNumber", failed)
        Dim board As String = ReadWmi("SELECT SerialNumber FROM Win32_BaseBoard", "SerialNumber", failed)
        Dim cpu As String = ReadWmi("SELECT ProcessorId FROM Win32_Processor", "ProcessorId", failed)
        Dim disk As String = ReadSystemDiskSerial(failed)
        Return ResolveCurrent(uuid, bios, board, cpu, disk, ReadPhysicalMacs(), ReadMachineGuid(), failed)
    End Function

    ''' <summary>Resolves this device's identity. When a hardware read failed, the accepted value is
    ''' kept as it is. Otherwise the stored anchor is judged: a clone is marked and its value rebuilt on
    ''' the fresh secret the store returns, and a device matching the accepted value refreshes the
    ''' anchor.</summary>
    Friend Shared Function ResolveCurrent(uuid As String, bios As String, board As String, cpu As String, disk As String, macs As IEnumerable(Of String), machineGuid As String, readFailed As Boolean) As SilaDeviceIdentity
        ' This secret reader receives the machine GUID; the clone branch below composes again with
        ' the nonce instead.
        Dim identity As SilaDeviceIdentity = Compose(uuid, bios, board, cpu, disk, macs, machineGuid, Function() VelratoDeviceIdentityStore.ReadOrCreateSecret(machineGuid))

        Dim computed As String
        Dim verdict As AnchorVerdict
        Dim stored As String
        Dim accepted As String

        If readFailed Then
            ' Cleared first so the support report never shows a verdict from an earlier resolve
            ' after a failed read.
            _lastAnchorVerdict = AnchorVerdict.Unknown

            ' A failed read may have lost a part, so the accepted value stands in for the recomputed one.
            stored = VelratoDeviceIdentityStore.ReadAccepted()
            ' The stored value keeps the current quality (Weak when nothing composed) and reports
            ' its parts only as STORED.
            If stored.Length > 0 Then
                Return New SilaDeviceIdentity(stored, If(identity Is Nothing, WeakQuality, identity.Quality), (New List(Of String) From {"STORED"}).AsReadOnly())
            End If

            ' Reached with no accepted value; the freshly composed value is used, and the anchor
            ' is neither judged nor written.
            Return identity
        End If

        computed = ComposeAnchor(macs, disk, uuid)
        ' The candidate reaches the store only once a value is accepted.
        _lastAnchorCandidate = computed
        verdict = JudgeAnchor(VelratoDeviceIdentityStore.ReadAnchor(), macs, disk, uuid)
        accepted = VelratoDeviceIdentityStore.ReadAccepted()

        ' A device that still yields the accepted value is the same device.
        If identity IsNot Nothing AndAlso accepted.Length > 0 AndAlso String.Equals(identity.Hardware, accepted, StringComparison.Ordinal) Then
            ' The accepted value outranks the anchor, so a device whose cards and disk were
            ' replaced but whose hardware value is unchanged is never treated as a clone.
            verdict = AnchorVerdict.SameDevice
        End If

        _lastAnchorVerdict = verdict

        If verdict = AnchorVerdict.Clone Then
            ' The first detection marks the clone and rebuilds the value on the fresh secret the store
            ' returns, so the copy no longer shares the original's device value.
            If Not VelratoDeviceIdentityStore.ReadCloneDetectedAt().HasValue Then
                Dim nonce As String = VelratoDeviceIdentityStore.ResetForClone(DateTime.UtcNow)
                ' A nonce shorter than 32 characters is treated as a mark that was not stored: it
                ' is logged and the value is not rebuilt.
                If nonce.Length >= 32 Then
                    identity = Compose(uuid, bios, board, cpu, disk, macs, machineGuid, Function() nonce)
                Else
                    VelratoActivationLog.Note("Identity", "Clone", "CLONE_MARK_NOT_PERSISTED", Nothing)
                End If
            End If

            ' A clone returns before the anchor refresh, so the original's anchor stays in place
            ' until a value is accepted.
            Return identity
        End If

        If verdict = AnchorVerdict.DiskOnlyMismatch Then
            Trace.WriteLine("Device identity: the system disk differs and no network card is comparable; logged only.")
        End If

        ' Once the accepted value holds this machine, the stored anchor is refreshed to the current
        ' readings.
        accepted = VelratoDeviceIdentityStore.ReadAccepted()
        ' Written only when it differs from the stored anchor, which avoids a store write on every
        ' start.
        If identity IsNot Nothing AndAlso accepted.Length > 0 AndAlso String.Equals(identity.Hardware, accepted, StringComparison.Ordinal) AndAlso Not String.Equals(VelratoDeviceIdentityStore.ReadAnchor(), computed, StringComparison.Ordinal) Then
            VelratoDeviceIdentityStore.WriteAnchor(computed)
        End If

        Return identity
    End Function

    Private Shared Function WmiSearcher(query As String) As Management.ManagementObjectSearcher
        ' The eight-second timeout bounds each enumeration step; a forward-only result set can be
        ' walked only once.
        Return New Management.ManagementObjectSearcher(New Management.ManagementScope("\\.\root\cimv2"), New Management.ObjectQuery(query), New Management.EnumerationOptions() With {
            .Timeout = TimeSpan.FromSeconds(8),
            .ReturnImmediately = True,
            .Rewindable = False
        })
    End Function

    Private Shared Function ReadWmi(query As String, column As String, ByRef failed As Boolean) As String
        Try
            Using searcher As Management.ManagementObjectSearcher = WmiSearcher(query)
                For Each record As Management.ManagementBaseObject In searcher.Get()
                    Using record
                        ' The first non-blank value wins, so on a multi-processor machine only the
                        ' first ProcessorId is used.
                        Dim value As String = Convert.ToString(record(column))

                        If Not String.IsNullOrWhiteSpace(value) Then
                            Return value.Trim()
                        End If
                    End Using
                Next
            End Using
        Catch ex As Exception
            ' Any exception, including a timeout, counts as a failed read and yields empty.
            failed = True
            Trace.WriteLine("Device identity part unavailable: " & column & " " & ex.GetType().Name)
        End Try

        Return String.Empty
    End Function

    Private Shared Function ReadSystemDiskSerial(ByRef failed As Boolean) As String
        Try
            ' Environment.SystemDirectory "C:\Windows\system32" gives root "C:\", trimmed to the
            ' "C:" form Win32_LogicalDisk uses as DeviceID.
            Dim drive As String = Path.GetPathRoot(Environment.SystemDirectory).TrimEnd("\"c)

            Using partitions As Management.ManagementObjectSearcher = WmiSearcher("ASSOCIATORS OF {Win32_LogicalDisk.DeviceID='" & drive & "'} WHERE AssocClass=Win32_LogicalDiskToPartition")
                For Each partition As Management.ManagementBaseObject In partitions.Get()
                    Using partition
                        Dim partitionId As String = Convert.ToString(partition("DeviceID"))

                        ' Backslashes and quotes in the partition ID are escaped for the WQL
                        ' string literal.
                        Using disks As Management.ManagementObjectSearcher = WmiSearcher("ASSOCIATORS OF {Win32_DiskPartition.DeviceID='" & partitionId.Replace("\", "\\").Replace("'", "\'") & "'} WHERE AssocClass=Win32_DiskDriveToDiskPartition")
                            For Each disk As Management.ManagementBaseObject In disks.Get()
                                Using disk
                                    Dim serial As String = Convert.ToString(disk("SerialNumber"))

                                    ' A drive that reports no serial falls back to its physical media entry.
                                    If String.IsNullOrWhiteSpace(serial) Then
                                        ' Exceptions from this lookup reach the outer Catch and
                                        ' mark the read as failed.
                                        serial = ReadPhysicalMediaSerial(Convert.ToString(disk("DeviceID")))
                                    End If

                                    If Not String.IsNullOrWhiteSpace(serial) Then
                                        Return serial.Trim()
                                    End If
                                End Using
                            Next
                        End Using
                    End Using
                Next
            End Using
        Catch ex As Exception
            failed = True
            Trace.WriteLine("Device identity part unavailable: DISK " & ex.GetType().Name)
        End Try

        Return String.Empty
    End Function

    Private Shared Function ReadPhysicalMediaSerial(diskDeviceId As String) As String
        If String.IsNullOrWhiteSpace(diskDeviceId) Then
            Return String.Empty
        End If

        Using media As Management.ManagementObjectSearcher = WmiSearcher("SELECT Tag, SerialNumber FROM Win32_PhysicalMedia")
            For Each record As Management.ManagementBaseObject In media.Get()
                Using record
                    If String.Equals(Convert.ToString(record("Tag")), diskDeviceId, StringComparison.OrdinalIgnoreCase) Then
                        Return Convert.ToString(record("SerialNumber"))
                    End If
                End Using
            Next
        End Using

        Return String.Empty
    End Function

    ''' <summary>The MAC of every physical network adapter on the PCI bus, so virtual, USB and other
    ''' removable adapters do not sway the anchor.</summary>
    Private Shared Function ReadPhysicalMacs() As IList(Of String)
        Dim macs As New List(Of String)()

        Try
            ' A failure here is only traced and does not set the failed flag; the anchor is then
            ' built without card hashes.
            Using adapters As Management.ManagementObjectSearcher = WmiSearcher("SELECT MACAddress, PNPDeviceID FROM Win32_NetworkAdapter WHERE PhysicalAdapter=TRUE AND MACAddress IS NOT NULL")
                For Each adapter As Management.ManagementBaseObject In adapters.Get()
                    Using adapter
                        ' A PNPDeviceID of Nothing converts to empty and is skipped.
                        If Convert.ToString(adapter("PNPDeviceID")).StartsWith("PCI\", StringComparison.OrdinalIgnoreCase) Then
                            macs.Add(Convert.ToString(adapter("MACAddress")))
                        End If
                    End Using
                Next
            End Using
        Catch ex As Exception
            Trace.WriteLine("Device identity part unavailable: MAC " & ex.GetType().Name)
        End Try

        Return macs
    End Function

    Friend Shared Function ReadMachineGuid() As String
        Try
            ' The 64-bit view reads the real Cryptography key from a 32-bit process instead of the
            ' WOW6432Node copy.
            Using hive As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                Using key As RegistryKey = hive.OpenSubKey("SOFTWARE\Microsoft\Cryptography")
                    If key IsNot Nothing Then
                        Return Convert.ToString(key.GetValue("MachineGuid"))
                    End If
                End Using
            End Using
        Catch ex As Exception
            Trace.WriteLine("Device identity part unavailable: GUID " & ex.GetType().Name)
        End Try

        Return String.Empty
    End Function

    Private Shared Function InstallSecret() As String
        Return VelratoDeviceIdentityStore.ReadOrCreateSecret(Nothing)
    End Function

    ''' <summary>Whether the server carries the v2 device-identity capability. Only a positive reading
    ''' is cached, per data source and database, so a server upgrade is seen on the next check.</summary>
    Public Shared Function ServerSupports(connection As SqlClient.SqlConnection, timeoutSeconds As Integer) As Boolean
        If connection Is Nothing Then
            Return False
        End If

        Dim key As String = connection.DataSource & "|" & connection.Database
        If SupportedServers.ContainsKey(key) Then
            Return True
        End If

        ' Any exception from the query, such as a closed connection or a timeout, reaches the
        ' caller; nothing is cached in that case.
        Using probe As New SqlClient.SqlCommand(CapabilityQuery, connection)
            probe.CommandTimeout = Math.Max(1, timeoutSeconds)

            ' COUNT always returns one row, so the result is 0 or 1 and never Nothing.
            Dim supports As Boolean = Convert.ToInt32(probe.ExecuteScalar()) > 0
            If supports Then
                SupportedServers(key) = True
            End If

            Return supports
        End Using
    End Function

    ''' <summary>Drops the cached supported-server reading for a connection, so the next check reads
    ''' the server afresh.</summary>
    Public Shared Sub ForgetServer(connection As SqlClient.SqlConnection)
        If connection IsNot Nothing Then
            Dim unused As Boolean
            SupportedServers.TryRemove(connection.DataSource & "|" & connection.Database, unused)
        End If
    End Sub

    ''' <summary>Builds the wire fingerprint for a server connection: the v2 device value on a server
    ''' that supports it, otherwise the legacy fingerprint. Once a clone was detected, neither the
    ''' accepted value nor the legacy fingerprint is sent along.</summary>
    Public Shared Function ForServer(connection As SqlClient.SqlConnection, legacyFingerprint As String, timeoutSeconds As Integer) As VelratoDeviceWire
        ' A blank legacy fingerprint means the legacy wire is sent even to a v2 server, and the
        ' capability probe is then not run.
        If String.IsNullOrWhiteSpace(legacyFingerprint) OrElse Not ServerSupports(connection, timeoutSeconds) Then
            Return VelratoDeviceWire.Legacy(legacyFingerprint)
        End If

        Dim identity As SilaDeviceIdentity = SilaDeviceIdentity.Current()

        If identity Is Nothing Then
            Return VelratoDeviceWire.Legacy(legacyFingerprint)
        End If

        Dim accepted, alternate As String
        If VelratoDeviceIdentityStore.ReadCloneDetectedAt().HasValue Then
            ' After a clone mark only the fresh value goes out, so the copy cannot claim the
            ' original's accepted value or legacy fingerprint.
            Return New VelratoDeviceWire(identity.Hardware, Nothing, Nothing, FingerprintVersion, identity.Quality, True)
        Else
            accepted = VelratoDeviceIdentityStore.ReadAccepted()
            ' The previous value is sent only when it differs from the current one, so an
            ' unchanged device sends no alternate.
            alternate = If(Not String.IsNullOrEmpty(accepted) AndAlso Not String.Equals(accepted, identity.Hardware, StringComparison.Ordinal), accepted, Nothing)
            Return New VelratoDeviceWire(identity.Hardware, alternate, legacyFingerprint.Trim(), FingerprintVersion, identity.Quality, True)
        End If
    End Function

    Public Shared Sub RecordAccepted(wire As VelratoDeviceWire)
        If wire IsNot Nothing AndAlso wire.Enabled Then
            ' Only an enabled wire is stored; a legacy wire leaves the accepted value, clone mark
            ' and anchor untouched.
            VelratoDeviceIdentityStore.WriteAccepted(wire.Fingerprint)
            ' An accepted v2 value clears a stale clone mark so it cannot veto a later reissue.
            VelratoDeviceIdentityStore.ClearCloneDetected()

            ' Only an accepted value confirms the anchor.
            If _lastAnchorCandidate IsNot Nothing Then
                VelratoDeviceIdentityStore.WriteAnchor(_lastAnchorCandidate)
            End If
        End If
    End Sub

    ''' <summary>The time (UTC) a clone was detected on this device, if any.</summary>
    Public Shared ReadOnly Property CloneDetectedAtUtc As DateTime?
        Get
            Return VelratoDeviceIdentityStore.ReadCloneDetectedAt()
        End Get
    End Property

    ''' <summary>Whether the saved device state was written before the clone mark; False when either
    ''' date is missing.</summary>
    Friend Shared Function SavedStatePrecedesCloneMark(cloneMarkUtc As Nullable(Of DateTime), savedStateUtc As Nullable(Of DateTime)) As Boolean
        ' Equal times give False: the saved state must be strictly older than the mark.
        Return cloneMarkUtc.HasValue AndAlso savedStateUtc.HasValue AndAlso savedStateUtc.Value < cloneMarkUtc.Value
    End Function

    Private Shared Function AnchorVerdictText(verdict As AnchorVerdict) As String
        Select Case verdict
            Case AnchorVerdict.SameDevice
                Return "الجهاز نفسه / SameDevice"
            Case AnchorVerdict.Clone
                Return "نسخة مستنسخة / Clone"
            Case AnchorVerdict.DiskOnlyMismatch
                Return "قرص مختلف فقط / DiskOnlyMismatch"
            Case Else
                Return "غير محدد / Unknown"
        End Select
    End Function

    ''' <summary>A readable report for support: the secret's persistence, the shortened device and
    ''' accepted values, the fingerprint version, quality, parts, anchor verdict and clone mark.</summary>
    Public Shared Function SupportReport() As String
        ' Calls Current(), so the first report in a process can wait on the WMI reads as well.
        Dim identity As SilaDeviceIdentity = SilaDeviceIdentity.Current()
        Dim accepted As String = VelratoDeviceIdentityStore.ReadAccepted()
        Dim cloneMark As Nullable(Of DateTime) = VelratoDeviceIdentityStore.ReadCloneDetectedAt()

        Dim lines As New List(Of String)()
        lines.Add("تقرير هوية الجهاز / Sila device identity report")
        lines.Add("ثبات سر الهوية: " & VelratoDeviceIdentityStore.PersistenceSummary())
        lines.Add("السيريال المعروض / Displayed serial: " & If(identity Is Nothing, "غير متاح / N/A", ShortValue(identity.Hardware)))
        lines.Add("إصدار البصمة / Fingerprint version: " & FingerprintVersion.ToString(Globalization.CultureInfo.InvariantCulture))
        lines.Add("الجودة / Quality: " & If(identity Is Nothing, "-", identity.Quality))
        lines.Add("أجزاء البصمة / Parts: " & If(identity Is Nothing OrElse identity.Parts.Count = 0, "-", String.Join("+", identity.Parts)))
        ' Reflects the resolve in this process only; it stays Unknown until Current() has run with
        ' successful reads.
        lines.Add("حكم المرساة / Anchor verdict: " & AnchorVerdictText(_lastAnchorVerdict))
        lines.Add("القيمة المقبولة / Accepted value: " & If(accepted.Length = 0, "لا يوجد / none", ShortValue(accepted)))
        lines.Add("نسخة مستنسخة / Clone detected: " & If(cloneMark.HasValue, "نعم / yes at " & cloneMark.Value.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & " UTC", "لا / no"))

        Return String.Join(vbCrLf, lines)
    End Function

    ' Support sees enough to recognise a machine without the whole value becoming readable by anyone
    ' with access to a diagnostic file.
    Private Shared Function ShortValue(value As String) As String
        If String.IsNullOrEmpty(value) Then
            Return "-"
        End If
        ' The first seven characters are the "S2-" marker plus the first hash group, e.g.
        ' "S2-1A2B…".
        Return If(value.Length <= 7, value, value.Substring(0, 7) & "…")
    End Function

    ''' <summary>The accepted device value, or the legacy fingerprint when no value has ever been
    ''' accepted.</summary>
    Public Shared Function AcceptedOr(legacyFingerprint As String) As String
        Dim accepted As String = VelratoDeviceIdentityStore.ReadAccepted()
        If Not String.IsNullOrEmpty(accepted) Then
            Return accepted
        End If

        Return legacyFingerprint
    End Function
End Class
