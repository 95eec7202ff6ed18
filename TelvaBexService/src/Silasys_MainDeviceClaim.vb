' Coordinates which single device acts as the main device for a company database, using row Id=1
' of TblMainDeviceClaim as a time-limited lease. SilaMainDeviceClaimPolicy makes every decision as
' a pure function of a SilaMainDeviceClaimSnapshot and a supplied UTC time. SilaMainDeviceIdentity
' supplies this machine's fingerprint, and SilaMainDeviceClaimRepository reads the row into a
' snapshot and performs every write. A device claims with TryClaim, whose UPDATE condition repeats
' CanClaim's rules in SQL, then keeps the lease with Heartbeat and gives it up with Release.
' Another device moves control through RequestTakeover: the owner's next heartbeat ends its lease,
' or the requester forces the claim once ForcedTakeoverAfter has passed.
Imports System.Data.SqlClient

''' <summary>
''' السياسة الصافية للجهاز الرئيسي المُطالَب به — Headless: لا واجهة ولا مسار
''' لقاعدة المركز. كل القرارات دوال على لقطة (قيم فقط) بوقت محقون؛ لا
''' قاعدة ولا ساعة نظام ولا هوية مستخدم داخل المنطق حتى تُغطَّى المسارات
''' (متوقف/حي) و(هذا الجهاز/ليس هذا الجهاز) بلا حالة.
''' </summary>
Public NotInheritable Class SilaMainDeviceClaimPolicy

    ' --------------------------- الثوابت ----------------------
    Public Shared ReadOnly LeaseLength As TimeSpan = TimeSpan.FromSeconds(120)
    ''' <summary>
    ''' A claim or heartbeat sets the lease to now + 120 s. At the 30 s cadence named here, one
    ''' lease spans four beats.
    ''' </summary>
    Public Shared ReadOnly HeartbeatEvery As TimeSpan = TimeSpan.FromSeconds(30)
    ''' <summary>
    ''' This window (180 s) is longer than the lease, so in IsAlive the lease expiry usually decides
    ''' first. Example: a beat at 10:00:00 gives a lease to 10:02:00, and at 10:02:30 the device is
    ''' not alive although its beat is only 150 s old.
    ''' </summary>
    Public Shared ReadOnly AliveWindow As TimeSpan = TimeSpan.FromMinutes(3)
    ''' <summary>
    ''' Used only by IsDropped, to separate an owner that is merely stopped from one silent for over
    ''' a day.
    ''' </summary>
    Public Shared ReadOnly DroppedAfter As TimeSpan = TimeSpan.FromHours(24)
    ''' <summary>طلب الاستيلاء: يحق للطالب التملّك قسرًا بعد 75 ثانية من طلبه.</summary>
    Public Shared ReadOnly ForcedTakeoverAfter As TimeSpan = TimeSpan.FromSeconds(75)
    ''' <summary>يُحجز التملّك للجهاز الطالب للاستيلاء 120 ثانية من طلبه.</summary>
    Public Shared ReadOnly TakeoverReservedFor As TimeSpan = TimeSpan.FromSeconds(120)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' An owner exists only when the snapshot is present, the table exists and the stored
    ''' fingerprint is not blank. Release leaves the fingerprint in place, so a released row still
    ''' has an owner but is not alive.
    ''' </summary>
    Public Shared Function HasOwner(s As SilaMainDeviceClaimSnapshot) As Boolean
        Return s IsNot Nothing AndAlso s.TableReady AndAlso
               Not String.IsNullOrWhiteSpace(s.DeviceFingerprint)
    End Function

    ''' <summary>
    ''' Fingerprints compare case-insensitively. A null or blank argument never matches, because
    ''' HasOwner already requires a non-blank stored value.
    ''' </summary>
    Public Shared Function IsOwnedBy(s As SilaMainDeviceClaimSnapshot,
                                     fingerprint As String) As Boolean
        Return HasOwner(s) AndAlso String.Equals(s.DeviceFingerprint, fingerprint,
                                                 StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>رئيسي حي: مالك وإيجار سارٍ ونبضة في نافذة الحياة.</summary>
    Public Shared Function IsAlive(s As SilaMainDeviceClaimSnapshot,
                                   nowUtc As DateTime) As Boolean
        ' Both tests must hold: the lease ends at or after now (inclusive), and the last heartbeat
        ' is at most AliveWindow old. A missing time on either side means not alive.
        Return HasOwner(s) AndAlso s.LeaseUntilUtc.HasValue AndAlso
               s.LeaseUntilUtc.Value >= nowUtc AndAlso
               s.LastHeartbeatUtc.HasValue AndAlso
               (nowUtc - s.LastHeartbeatUtc.Value) <= AliveWindow
    End Function

    Public Shared Function IsDropped(s As SilaMainDeviceClaimSnapshot,
                                     nowUtc As DateTime) As Boolean
        ' Ownership is checked first, so an empty row is never reported as dropped.
        If Not HasOwner(s) Then Return False
        ' An owner row with no heartbeat at all counts as dropped, as does one whose beat is
        ' strictly more than 24 h old.
        Return Not s.LastHeartbeatUtc.HasValue OrElse
               (nowUtc - s.LastHeartbeatUtc.Value) > DroppedAfter
    End Function

    Public Shared Function IsServiceAlive(s As SilaMainDeviceClaimSnapshot,
                                          nowUtc As DateTime) As Boolean
        ' A live owner whose host mode text equals service, ignoring case.
        Return IsAlive(s, nowUtc) AndAlso
               String.Equals(s.HostMode, "service", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' نظير شرط التملّك الذري في TryClaim: البرنامج المفتوح لا يزيح خدمة
    ''' إيجارها سارٍ؛ وطلب استيلاء من جهاز آخر يحجز التملّك له مدة الحجز؛
    ''' ثم يُسمح إن لم يوجد مالك أو كان المالك هذا الجهاز أو انتهى الإيجار أو
    ''' مضت مهلة الاستيلاء القسري على طلب هذا الجهاز.
    ''' </summary>
    Public Shared Function CanClaim(s As SilaMainDeviceClaimSnapshot,
                                    fingerprint As String,
                                    mode As String,
                                    nowUtc As DateTime) As Boolean
        ' Refuses outright when the row cannot be read or this device has no fingerprint to write.
        If s Is Nothing OrElse Not s.TableReady OrElse
           String.IsNullOrWhiteSpace(fingerprint) Then Return False
        ' Lease-only liveness, matching the SQL test LeaseUntilUtc>=@now. Unlike IsAlive it
        ' ignores heartbeat age, so a running lease counts even if beats stopped.
        Dim alive = s.LeaseUntilUtc.HasValue AndAlso s.LeaseUntilUtc.Value >= nowUtc
        ' First rule: a desktop claimant never displaces a service whose lease still runs, even
        ' with a takeover request. The same rule leads the WHERE clause in TryClaim.
        If String.Equals(mode, "desktop", StringComparison.OrdinalIgnoreCase) AndAlso
           String.Equals(s.HostMode, "service", StringComparison.OrdinalIgnoreCase) AndAlso
           alive Then Return False
        ' Second rule: a pending request from another device reserves the row for 120 s from its
        ' time, blocking every other claimant, including the current owner. Example: device B
        ' requests at T. Until T+120 s, devices A and C get False here, while B passes because the
        ' request is its own.
        If Not String.IsNullOrWhiteSpace(s.TakeoverRequestedBy) AndAlso
           Not String.Equals(s.TakeoverRequestedBy, fingerprint,
                             StringComparison.OrdinalIgnoreCase) AndAlso
           s.TakeoverRequestedUtc.HasValue AndAlso
           (nowUtc - s.TakeoverRequestedUtc.Value) < TakeoverReservedFor Then
            Return False
        End If
        ' The remaining checks accept, in order: an empty row, this device's own row, and an
        ' expired lease.
        If Not HasOwner(s) Then Return True
        If IsOwnedBy(s, fingerprint) Then Return True
        If Not alive Then Return True
        ' Otherwise the owner's lease still runs, and only the takeover requester may claim, once
        ' at least 75 s have passed since its request. Example: B requested at T while owner A
        ' stopped beating with a lease to T+100. B gets False at T+60 and True at T+75. If A
        ' yields at an earlier heartbeat, its lease ends and the expired-lease check above lets B
        ' in at once.
        Return String.Equals(s.TakeoverRequestedBy, fingerprint,
                             StringComparison.OrdinalIgnoreCase) AndAlso
               s.TakeoverRequestedUtc.HasValue AndAlso
               (nowUtc - s.TakeoverRequestedUtc.Value) >= ForcedTakeoverAfter
    End Function

    ''' <summary>يتنحّى المالك إذا طلب جهاز آخر الاستيلاء.</summary>
    Public Shared Function ShouldYield(s As SilaMainDeviceClaimSnapshot,
                                       fingerprint As String) As Boolean
        ' True as soon as any other device has a request recorded, with no time test. Heartbeat on
        ' the server stops renewing only while that request is under 120 s old.
        Return IsOwnedBy(s, fingerprint) AndAlso
               Not String.IsNullOrWhiteSpace(s.TakeoverRequestedBy) AndAlso
               Not String.Equals(s.TakeoverRequestedBy, fingerprint,
                                 StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function BackupAllowed(licenseKind As String) As Boolean
        ' Only the two license kinds Perpetual and Subscription allow backup, compared
        ' case-insensitively. Null, empty or any other kind gives False.
        Return String.Equals(licenseKind, "Perpetual",
                             StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(licenseKind, "Subscription",
                             StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Builds a one-line status for display, testing in order: unreadable row, no owner, alive,
    ''' dropped, then merely stopped.
    ''' </summary>
    Public Shared Function StateText(s As SilaMainDeviceClaimSnapshot,
                                     nowUtc As DateTime,
                                     myFingerprint As String) As String
        If s Is Nothing OrElse Not s.TableReady Then
            Return "سجل الجهاز الرئيسي غير جاهز؛ افتح الشركة مرة على الجهاز الرئيسي لتحديثها."
        End If
        If Not HasOwner(s) Then
            Return "لا يوجد جهاز رئيسي مسجّل لهذه الشركة."
        End If
        ' This device is shown by a fixed phrase, any other device by its stored machine name in
        ' quotes.
        Dim who As String = If(IsOwnedBy(s, myFingerprint),
            "هذا الجهاز", "«" & s.MachineName & "»")
        ' Any host mode other than service is described as the open program.
        Dim how = If(String.Equals(s.HostMode, "service", StringComparison.OrdinalIgnoreCase),
                     "خدمات سيلا", "البرنامج المفتوح")
        If IsAlive(s, nowUtc) Then
            Return "الجهاز الرئيسي: " & who & " — يعمل عبر " & how & "."
        End If
        ' Stamp marked the heartbeat as UTC, so ToLocalTime converts it to this machine's zone
        ' before formatting. With no heartbeat, a fixed placeholder text is used.
        Dim since As String = If(s.LastHeartbeatUtc.HasValue,
            s.LastHeartbeatUtc.Value.ToLocalTime().ToString("yyyy/MM/dd HH:mm"), "غير معروف")
        ' Reached only when not alive. Dropped adds the over-a-day remark to the stopped text.
        If IsDropped(s, nowUtc) Then
            Return "الجهاز الرئيسي " & who & " متوقف منذ " & since & " (أكثر من يوم)."
        End If
        Return "الجهاز الرئيسي " & who & " متوقف منذ " & since & "."
    End Function

    ''' <summary>
    ''' منع حصري: خادم سيلا ويب المحلي يعمل على الجهاز الرئيسي وحده؛ ويُقبل
    ''' الجهاز المالك حتى لو كان متوقفًا. نص الرفض فارغ يعني القبول.
    ''' </summary>
    Public Shared Function LocalWebServerRefusal(s As SilaMainDeviceClaimSnapshot,
                                                 nowUtc As DateTime,
                                                 myFingerprint As String) As String
        ' Returns the reason to refuse starting the local web server, or an empty string when this
        ' device owns the row.
        If s Is Nothing OrElse Not s.TableReady Then
            Return "سجل الجهاز الرئيسي غير جاهز لهذه الشركة؛ افتح الشركة مرة على " &
                "الجهاز الرئيسي لتحديثها، ثم أعد المحاولة."
        End If
        If Not HasOwner(s) Then
            Return "لا يوجد جهاز رئيسي لهذه الشركة بعد، وخادم سيلا ويب المحلي يعمل " &
                "على الجهاز الرئيسي وحده. اجعل هذا الجهاز هو الرئيسي من شاشة " &
                "«الجهاز الرئيسي | خدمات سيلا» أولًا."
        End If
        ' Ownership alone is enough, so an owner whose lease has lapsed still passes.
        If IsOwnedBy(s, myFingerprint) Then Return String.Empty
        Dim text = "هذا الجهاز ليس الجهاز الرئيسي لهذه الشركة؛ الجهاز الرئيسي هو «" &
            s.MachineName & "»، وخادم سيلا ويب المحلي يعمل عليه وحده."
        ' When the owner is not alive, the text adds a hint on moving the server to this device
        ' through the claim screen.
        If Not IsAlive(s, nowUtc) Then
            text &= " الجهاز الرئيسي متوقف الآن؛ لنقل الخادم إلى هذا الجهاز اضغط " &
                "«اجعله الرئيسي» في شاشة «الجهاز الرئيسي | خدمات سيلا»."
        End If
        Return text
    End Function

    Public Shared Function MainDeviceCaption(s As SilaMainDeviceClaimSnapshot,
                                             nowUtc As DateTime,
                                             myFingerprint As String) As String
        If s Is Nothing OrElse Not s.TableReady Then
            Return "غير جاهز (افتح الشركة مرة لتحديثها)"
        End If
        If Not HasOwner(s) Then
            Return "لا يوجد جهاز رئيسي لهذه الشركة"
        End If
        ' Only running or stopped (IsAlive) is shown here, with no dropped distinction.
        Dim state = If(IsAlive(s, nowUtc), "يعمل", "متوقف")
        ' The own device shows its own machine name in parentheses, and any other device adds a
        ' not-the-main-device remark.
        If IsOwnedBy(s, myFingerprint) Then
            Return "هذا الجهاز (" & s.MachineName & ") — " & state
        End If
        Return "«" & s.MachineName & "» — " & state & " — هذا الجهاز ليس الرئيسي"
    End Function

End Class
''' <summary>
''' هوية الجهاز المستقرّة: بصمة ثابتة مشتقّة من معرّف النظام، مع اسم الحاسوب
''' للعرض فقط.
''' </summary>
Public NotInheritable Class SilaMainDeviceIdentity

    ''' <summary>
    ''' Cached fingerprint, computed on the first read of Fingerprint and kept for the process
    ''' lifetime.
    ''' </summary>
    Private Shared _fingerprint As String

    ''' <summary>
    ''' When non-empty, it replaces the computed fingerprint without touching the cache.
    ''' </summary>
    Friend Shared TestOverride As String

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Fingerprint As String
        Get
            ' The override is checked on every read, so clearing it restores the cached or
            ' computed value.
            If Not String.IsNullOrEmpty(TestOverride) Then Return TestOverride
            If _fingerprint Is Nothing Then _fingerprint = Compute()
            Return _fingerprint
        End Get
    End Property

    Public Shared ReadOnly Property MachineName As String
        Get
            Dim value = Environment.MachineName
            ' Cut to 64 characters, the size of the @machine parameter in TryClaim.
            Return If(value.Length > 64, value.Substring(0, 64), value)
        End Get
    End Property

    ''' <summary>
    ''' Derives the fingerprint from the Windows MachineGuid, read through the 64-bit registry view
    ''' so 32-bit and 64-bit processes get the same value.
    ''' </summary>
    Private Shared Function Compute() As String
        Dim root = String.Empty
        ' Any failure opening or reading the registry is swallowed. root stays empty and the
        ' fallback below applies.
        Try
            Using hive = Microsoft.Win32.RegistryKey.OpenBaseKey(
                Microsoft.Win32.RegistryHive.LocalMachine,
                Microsoft.Win32.RegistryView.Registry64)
                Using key = hive.OpenSubKey(
                    "SOFTWARE\Microsoft\Cryptography", False)
                    If key IsNot Nothing Then
                        root = Convert.ToString(key.GetValue(
                            "MachineGuid", String.Empty))
                    End If
                End Using
            End Using
        Catch
        End Try
        ' Without a MachineGuid, the fingerprint depends on the machine name, so renaming the
        ' machine would change it.
        If String.IsNullOrWhiteSpace(root) Then
            root = "NAME:" & Environment.MachineName.ToUpperInvariant()
        End If
        Using sha = System.Security.Cryptography.SHA256.Create()
            ' The source is trimmed and upper-cased before hashing, so case or surrounding spaces
            ' do not change the result. The fixed prefix is part of the hashed text.
            Dim bytes = sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(
                "SILA-MAIN-DEVICE|" & root.Trim().ToUpperInvariant()))
            ' Keeps the first 20 of SHA-256's 32 bytes. BitConverter gives upper-case hex pairs
            ' joined by dashes, which are removed, so the result is MD1- plus 40 hex characters:
            ' 44 in all, within the 128-character @fp parameter.
            Return "MD1-" & BitConverter.ToString(bytes, 0, 20).Replace("-", String.Empty)
        End Using
    End Function

End Class
''' <summary>
''' كل نص SQL الخاص بالجهاز الرئيسي المُطالَب به في مكان واحد: سجل
''' TblMainDeviceClaim في قاعدة الشركة. غياب الجدول لا يُرمى خطأً بل يُبلَّغ
''' به المستدعي (TableReady أو False أو Unavailable).
''' </summary>
Public NotInheritable Class SilaMainDeviceClaimRepository

    ''' <summary>
    ''' Applies to every command in this class.
    ''' </summary>
    Private Const CommandTimeoutSeconds As Integer = 15

    'وقت UTC من الخادم يحسم ميعاد الإيجار لا ساعة أيّ جهاز
    Private Const ReadSql As String =
        "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NULL" &
        " BEGIN SELECT CAST(0 AS bit) TableReady, SYSUTCDATETIME() DbNow; RETURN; END " &
        "SELECT CAST(1 AS bit) TableReady, SYSUTCDATETIME() DbNow, c.MachineName," &
        " c.DeviceFingerprint, c.HostMode, c.ServiceVersion, c.LicenseKind, c.Generation," &
        " c.ClaimedUtc, c.LastHeartbeatUtc, c.LeaseUntilUtc, c.WorkersJson," &
        " c.LastBackupUtc, c.LastBackupState, c.TakeoverRequestedBy, c.TakeoverRequestedUtc" &
        " FROM (SELECT 1 k) x LEFT JOIN dbo.TblMainDeviceClaim c ON c.Id=1"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Opens its own connection and closes it after reading. The other overload reuses a connection
    ''' that is already open.
    ''' </summary>
    Public Shared Function Read(companyConnectionString As String) As SilaMainDeviceClaimSnapshot
        Using connection = New SqlConnection(companyConnectionString)
            connection.Open()
            Return Read(connection)
        End Using
    End Function

    ''' <param name="connection">مفتوح ولا يُغلقه هنا</param>
    Public Shared Function Read(connection As SqlConnection) As SilaMainDeviceClaimSnapshot
        ' ReadSql always returns one row. When the table is missing, it returns only TableReady=0
        ' and the server time. Otherwise the LEFT JOIN from a one-row derived table yields a row
        ' even before record Id=1 exists, with every claim column NULL, which reads as no owner.
        Using command = New SqlCommand(ReadSql, connection) With {
            .CommandTimeout = CommandTimeoutSeconds}
            Using reader = command.ExecuteReader()
                Dim snapshot = New SilaMainDeviceClaimSnapshot()
                ' With the SQL above a row is expected; an untouched snapshot has TableReady
                ' False.
                If Not reader.Read() Then Return snapshot
                snapshot.TableReady = reader.GetBoolean(0)
                ' The server's SYSUTCDATETIME is a clock common to all devices, suitable to pass
                ' as nowUtc to the policy functions.
                snapshot.DatabaseUtcNow = reader.GetDateTime(1)
                ' Stops before reading ordinals 2 and up, which do not exist in the table-missing
                ' result.
                If Not snapshot.TableReady Then Return snapshot
                ' NULL text columns become empty strings and NULL times become Nothing, through
                ' Text and Stamp.
                snapshot.MachineName = Text(reader, 2)
                snapshot.DeviceFingerprint = Text(reader, 3)
                snapshot.HostMode = Text(reader, 4)
                snapshot.ServiceVersion = Text(reader, 5)
                snapshot.LicenseKind = Text(reader, 6)
                ' Read as a 64-bit integer; NULL reads as 0.
                snapshot.Generation = If(reader.IsDBNull(7), 0L, reader.GetInt64(7))
                snapshot.ClaimedUtc = Stamp(reader, 8)
                snapshot.LastHeartbeatUtc = Stamp(reader, 9)
                snapshot.LeaseUntilUtc = Stamp(reader, 10)
                snapshot.WorkersJson = Text(reader, 11)
                snapshot.LastBackupUtc = Stamp(reader, 12)
                snapshot.LastBackupState = Text(reader, 13)
                snapshot.TakeoverRequestedBy = Text(reader, 14)
                snapshot.TakeoverRequestedUtc = Stamp(reader, 15)
                Return snapshot
            End Using
        End Using
    End Function

    ''' <summary>
    ''' تملّك ذري في قاعدة الشركة نفسها: ينشئ السجل إن لم يوجد ثم يكتب الحيازة
    ''' بأمر تحديث واحد شرطه يطابق CanClaim. الإرجاع: هل أصبحت الحيازة لهذا الجهاز.
    ''' </summary>
    Public Shared Function TryClaim(companyConnectionString As String,
                                    fingerprint As String,
                                    machineName As String,
                                    mode As String,
                                    version As String) As Boolean
        ' Returns False without error when the table is missing. SQL errors propagate to the
        ' caller, unlike in Heartbeat.
        Using connection = New SqlConnection(companyConnectionString)
            connection.Open()
            ' The INSERT creates row 1 once, so the UPDATE has a row to match. One UPDATE then
            ' tests and writes, so no other statement runs between check and write. In T-SQL every
            ' right-hand side sees the old values, so the CASE tests compare against the previous
            ' holder. Generation and ClaimedUtc change only when fingerprint or mode differ from
            ' before, and a takeover request is cleared only if it was this device's own. The
            ' WHERE clause carries CanClaim's three rules in the same order.
            Dim sql =
                "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NULL" &
                " BEGIN SELECT 0; RETURN; END" &
                " IF NOT EXISTS (SELECT 1 FROM dbo.TblMainDeviceClaim WHERE Id=1)" &
                " INSERT dbo.TblMainDeviceClaim (Id, SaveDate, SaveTime)" &
                " VALUES (1, CAST(GETDATE() AS date), CAST(GETDATE() AS time(0)));" &
                " DECLARE @now datetime2(0)=SYSUTCDATETIME();" &
                " UPDATE dbo.TblMainDeviceClaim SET " &
                " Generation=CASE WHEN DeviceFingerprint=@fp AND HostMode=@mode" &
                " THEN Generation ELSE Generation+1 END," &
                " ClaimedUtc=CASE WHEN DeviceFingerprint=@fp AND HostMode=@mode" &
                " AND ClaimedUtc IS NOT NULL THEN ClaimedUtc ELSE @now END," &
                " DeviceFingerprint=@fp, MachineName=@machine, HostMode=@mode," &
                " ServiceVersion=@version, LastHeartbeatUtc=@now," &
                " LeaseUntilUtc=DATEADD(second,@lease,@now)," &
                " TakeoverRequestedUtc=CASE WHEN TakeoverRequestedBy=@fp THEN NULL" &
                " ELSE TakeoverRequestedUtc END," &
                " TakeoverRequestedBy=CASE WHEN TakeoverRequestedBy=@fp THEN NULL" &
                " ELSE TakeoverRequestedBy END," &
                " EditDate=CAST(GETDATE() AS date), EditTime=CAST(GETDATE() AS time(0))" &
                " WHERE Id=1 " &
                " AND NOT (@mode=N'desktop' AND ISNULL(HostMode,N'')=N'service' AND" &
                " ISNULL(LeaseUntilUtc,'19000101')>=@now) " &
                " AND NOT (ISNULL(TakeoverRequestedBy,N'')<>N'' AND" &
                " TakeoverRequestedBy<>@fp AND" &
                " TakeoverRequestedUtc>DATEADD(second,-@reserved,@now)) " &
                " AND (ISNULL(DeviceFingerprint,N'')=N'' OR DeviceFingerprint=@fp OR" &
                " LeaseUntilUtc IS NULL OR LeaseUntilUtc<@now" &
                "      OR (TakeoverRequestedBy=@fp" &
                " AND TakeoverRequestedUtc<=DATEADD(second,-@forced,@now)));" &
                " SELECT @@ROWCOUNT;"
            Using command = New SqlCommand(sql, connection) With {
                .CommandTimeout = CommandTimeoutSeconds}
                command.Parameters.Add("@fp", SqlDbType.NVarChar, 128).Value = fingerprint
                command.Parameters.Add("@machine", SqlDbType.NVarChar, 64).Value = Clip(machineName, 64)
                command.Parameters.Add("@mode", SqlDbType.VarChar, 16).Value = mode
                command.Parameters.Add("@version", SqlDbType.NVarChar, 32).Value = Clip(version, 32)
                ' The policy durations go in as whole seconds, so SQL uses the same 120, 75 and
                ' 120 second values as CanClaim.
                command.Parameters.Add("@lease", SqlDbType.Int).Value =
                    CInt(SilaMainDeviceClaimPolicy.LeaseLength.TotalSeconds)
                command.Parameters.Add("@forced", SqlDbType.Int).Value =
                    CInt(SilaMainDeviceClaimPolicy.ForcedTakeoverAfter.TotalSeconds)
                command.Parameters.Add("@reserved", SqlDbType.Int).Value =
                    CInt(SilaMainDeviceClaimPolicy.TakeoverReservedFor.TotalSeconds)
                ' @@ROWCOUNT is 1 only when the row met the conditions and was written. The
                ' table-missing branch returns 0.
                Return Convert.ToInt32(command.ExecuteScalar()) = 1
            End Using
        End Using
    End Function

    ''' <summary>
    ''' النبضة: تجدّد الإيجار إن كان هذا الجهاز المالك ولا طلب استيلاء من غيره؛
    ''' وإن وُجد طلب استيلاء تُنهي الإيجار فيتنحّى. أخطاء القاعدة تُرجع Unavailable.
    ''' </summary>
    Public Shared Function Heartbeat(companyConnectionString As String,
                                     fingerprint As String,
                                     mode As String,
                                     Optional workersJson As String = Nothing,
                                     Optional licenseKind As String = Nothing) As VelratoMainDeviceHeartbeatResult
        ' Result codes from the batch: -1 means no table, 0 renewed, 2 lease ended to yield, and 1
        ' means neither UPDATE matched.
        Try
            Using connection = New SqlConnection(companyConnectionString)
                connection.Open()
                ' The first UPDATE renews only for the current holder in the same mode, and only
                ' when no other device holds a reservation younger than 120 s; an older request no
                ' longer blocks renewal. Example: B requested at T. A's beat at T+30 fails the
                ' first UPDATE, and the second sets A's lease to one second ago, so CanClaim's
                ' expired-lease path admits B immediately. A beat at T+130 would renew normally.
                Dim sql =
                    "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NULL" &
                    " BEGIN SELECT -1; RETURN; END" &
                    " DECLARE @now datetime2(0)=SYSUTCDATETIME();" &
                    " UPDATE dbo.TblMainDeviceClaim SET" &
                    " LastHeartbeatUtc=@now, LeaseUntilUtc=DATEADD(second,@lease,@now)," &
                    " WorkersJson=ISNULL(@workers,WorkersJson)," &
                    " LicenseKind=ISNULL(@license,LicenseKind)" &
                    " WHERE Id=1 AND DeviceFingerprint=@fp AND HostMode=@mode" &
                    " AND (ISNULL(TakeoverRequestedBy,N'')=N'' OR TakeoverRequestedBy=@fp" &
                    " OR ISNULL(TakeoverRequestedUtc,'19000101')<DATEADD(second,-@reserved,@now));" &
                    " IF @@ROWCOUNT=1 BEGIN SELECT 0; RETURN; END" &
                    " UPDATE dbo.TblMainDeviceClaim SET LeaseUntilUtc=DATEADD(second,-1,@now)" &
                    " WHERE Id=1 AND DeviceFingerprint=@fp AND HostMode=@mode" &
                    " AND ISNULL(TakeoverRequestedBy,N'')<>N'';" &
                    " SELECT CASE WHEN @@ROWCOUNT=1 THEN 2 ELSE 1 END;"
                Using command = New SqlCommand(sql, connection) With {
                    .CommandTimeout = CommandTimeoutSeconds}
                    command.Parameters.Add("@fp", SqlDbType.NVarChar, 128).Value = fingerprint
                    command.Parameters.Add("@mode", SqlDbType.VarChar, 16).Value = mode
                    command.Parameters.Add("@lease", SqlDbType.Int).Value =
                        CInt(SilaMainDeviceClaimPolicy.LeaseLength.TotalSeconds)
                    command.Parameters.Add("@reserved", SqlDbType.Int).Value =
                        CInt(SilaMainDeviceClaimPolicy.TakeoverReservedFor.TotalSeconds)
                    ' Nothing keeps the stored WorkersJson through ISNULL. An empty string is
                    ' written as given and replaces it.
                    command.Parameters.Add("@workers", SqlDbType.NVarChar, -1).Value =
                        If(workersJson IsNot Nothing, CType(workersJson, Object), DBNull.Value)
                    ' Null or empty license text also keeps the stored value; any other value is
                    ' clipped to 16 characters.
                    command.Parameters.Add("@license", SqlDbType.VarChar, 16).Value =
                        If(Not String.IsNullOrEmpty(licenseKind),
                           CType(Clip(licenseKind, 16), Object), DBNull.Value)
                    Select Case Convert.ToInt32(command.ExecuteScalar())
                        Case 0
                            Return VelratoMainDeviceHeartbeatResult.Renewed
                        Case 2
                            Return VelratoMainDeviceHeartbeatResult.Yielded
                        Case -1
                            Return VelratoMainDeviceHeartbeatResult.Unavailable
                        ' Code 1 means this fingerprint and mode no longer hold the row, reported
                        ' as Lost.
                        Case Else
                            Return VelratoMainDeviceHeartbeatResult.Lost
                    End Select
                End Using
            End Using
        Catch ex As SqlException
            ' Database failures and connection-state errors map to Unavailable instead of
            ' throwing. Other exceptions still propagate.
            Return VelratoMainDeviceHeartbeatResult.Unavailable
        Catch ex As InvalidOperationException
            Return VelratoMainDeviceHeartbeatResult.Unavailable
        End Try
    End Function

    ''' <summary>إخلاء هادئ عند الإقفال: ينهي الإيجار فورًا.</summary>
    Public Shared Sub Release(companyConnectionString As String,
                              fingerprint As String,
                              mode As String)
        ' Sets the lease one second into the past, so it is already expired for both CanClaim and
        ' the TryClaim SQL. The fingerprint stays, so HasOwner remains true and the status texts
        ' show the device as stopped. Only a matching fingerprint and mode are affected.
        Execute(companyConnectionString,
            "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NOT NULL" &
            " UPDATE dbo.TblMainDeviceClaim SET LeaseUntilUtc=DATEADD(second,-1,SYSUTCDATETIME())" &
            " WHERE Id=1 AND DeviceFingerprint=@fp AND HostMode=@mode",
            Sub(command)
                command.Parameters.Add("@fp", SqlDbType.NVarChar, 128).Value = fingerprint
                command.Parameters.Add("@mode", SqlDbType.VarChar, 16).Value = mode
            End Sub)
    End Sub

    ''' <summary>
    ''' طلب استيلاء: تنتقل الحيازة حين يتنحّى الرئيسي أو بعد مهلة الاستيلاء القسري.
    ''' أمر مستقل فلا يتعارض مع كتابة النبضة.
    ''' </summary>
    Public Shared Sub RequestTakeover(companyConnectionString As String,
                                      fingerprint As String)
        ' Writes only when this device is not the current holder; a row with no fingerprint also
        ' qualifies. A new request replaces any earlier one, from this or another device, and
        ' restarts both the 75 s and 120 s windows from server time.
        Execute(companyConnectionString,
            "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NOT NULL" &
            " UPDATE dbo.TblMainDeviceClaim SET TakeoverRequestedBy=@fp," &
            " TakeoverRequestedUtc=SYSUTCDATETIME()" &
            " WHERE Id=1 AND ISNULL(DeviceFingerprint,N'')<>@fp",
            Sub(command)
                command.Parameters.Add("@fp", SqlDbType.NVarChar, 128).Value = fingerprint
            End Sub)
    End Sub

    ''' <summary>يسجّل نوع الترخيص على سجل الجهاز المالك.</summary>
    Public Shared Sub RecordLicenseKind(companyConnectionString As String,
                                        fingerprint As String,
                                        licenseKind As String)
        ' Matches on fingerprint only, regardless of host mode. A null license kind is stored as
        ' an empty string, not NULL.
        Execute(companyConnectionString,
            "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NOT NULL" &
            " UPDATE dbo.TblMainDeviceClaim SET LicenseKind=@license" &
            " WHERE Id=1 AND DeviceFingerprint=@fp",
            Sub(command)
                command.Parameters.Add("@fp", SqlDbType.NVarChar, 128).Value = fingerprint
                command.Parameters.Add("@license", SqlDbType.VarChar, 16).Value =
                    Clip(If(licenseKind, String.Empty), 16)
            End Sub)
    End Sub

    ''' <summary>
    ''' حالة النسخ الاحتياطي على الجهاز الرئيسي تُكتب حيث يُشغَّل (لا على
    ''' الجهاز المشاهد).
    ''' </summary>
    Public Shared Sub RecordBackup(companyConnectionString As String,
                                   fingerprint As String,
                                   successUtc As DateTime?,
                                   state As String)
        ' The state text is always overwritten, but a Nothing success time keeps the previous
        ' LastBackupUtc. A failed run therefore records its state without losing the time of the
        ' last success.
        Execute(companyConnectionString,
            "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NOT NULL" &
            " UPDATE dbo.TblMainDeviceClaim SET LastBackupUtc=ISNULL(@at,LastBackupUtc), LastBackupState=@state" &
            " WHERE Id=1 AND DeviceFingerprint=@fp",
            Sub(command)
                command.Parameters.Add("@fp", SqlDbType.NVarChar, 128).Value = fingerprint
                command.Parameters.Add("@at", SqlDbType.DateTime2).Value =
                    If(successUtc.HasValue, CType(successUtc.Value, Object), DBNull.Value)
                command.Parameters.Add("@state", SqlDbType.NVarChar, 400).Value =
                    Clip(If(state, String.Empty), 400)
            End Sub)
    End Sub

    ''' <summary>
    ''' Shared runner for write-only commands: a fresh connection per call, parameters bound by the
    ''' callback, and no error handling, so exceptions reach the caller. Each SQL text it receives
    ''' guards on the table's existence, so a missing table makes the call a no-op.
    ''' </summary>
    Private Shared Sub Execute(connectionString As String,
                               sql As String,
                               bind As Action(Of SqlCommand))
        Using connection = New SqlConnection(connectionString)
            connection.Open()
            Using command = New SqlCommand(sql, connection) With {
                .CommandTimeout = CommandTimeoutSeconds}
                bind.Invoke(command)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' NULL becomes an empty string, so the policy's blank checks treat NULL and empty alike.
    ''' </summary>
    Private Shared Function Text(reader As SqlDataReader, index As Integer) As String
        Return If(reader.IsDBNull(index), String.Empty,
                  Convert.ToString(reader.GetValue(index)))
    End Function

    ''' <summary>الأوقات مخزّنة في القاعدة بتوقيت UTC.</summary>
    Private Shared Function Stamp(reader As SqlDataReader, index As Integer) As DateTime?
        If reader.IsDBNull(index) Then Return Nothing
        ' The reader returns DateTime with Unspecified kind. Marking it UTC lets ToLocalTime in
        ' StateText convert it correctly.
        Return DateTime.SpecifyKind(reader.GetDateTime(index), DateTimeKind.Utc)
    End Function

    Friend Shared Function Clip(value As String, length As Integer) As String
        ' Null becomes empty and longer text is cut to the given length, matching the parameter
        ' sizes used above.
        If value Is Nothing Then Return String.Empty
        Return If(value.Length > length, value.Substring(0, length), value)
    End Function

End Class
