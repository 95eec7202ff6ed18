' Keeps a device secret, an anchor string, an accepted fingerprint and a clone timestamp in three
' copies, each encrypted with DPAPI at machine scope and fixed entropy: a primary file with all
' four fields, a mirror file with only secret and anchor, and a registry value with all four.
' Reads merge the copies through ReadEffectiveRecord. Writers take the shared Gate lock, read the
' effective record and rewrite each copy so the copies converge. File writes go through a temp
' file, then a replace or move, then a read-back check. VelratoActivationLog appends filtered
' single-line diagnostics to a size-rolled log and reads back its tail.
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' متجر هوية الجهاز المحمي. يحتفظ بالسر ونقطة الارتكاز وطابع الاستنساخ
''' في ملف محمي بـ DPAPI تحت البيانات المشتركة، مع نسخة DPAPI ثانية تحت
''' ProgramData القياسي وسجل محمي في الريجستري.
''' </summary>
Friend NotInheritable Class VelratoDeviceIdentityStore
    ''' <summary>
    ''' Every copy must decrypt to this as its first line; a record whose first line differs is
    ''' treated as absent, so changing this value orphans existing data.
    ''' </summary>
    Private Const Header As String = "VELRATO-DEVICE-IDENTITY-1"

    ''' <summary>
    ''' When either path override is set, the real registry is neither read nor written unless
    ''' RegistryReaderOverride or RegistryWriterOverride is supplied, which keeps overridden runs
    ''' away from machine state.
    ''' </summary>
    Friend Shared StorePathOverride As String
    Friend Shared MirrorPathOverride As String
    ''' <summary>
    ''' The reader returns the raw encrypted bytes; the writer receives encrypted bytes, and its
    ''' Boolean becomes WriteRegistryRecord's result without a read-back.
    ''' </summary>
    Friend Shared RegistryReaderOverride As Func(Of Byte())
    Friend Shared RegistryWriterOverride As Func(Of Byte(), Boolean)

    Private Const RegistryPath As String = "SOFTWARE\Velrato Technology\DeviceIdentity"
    ''' <summary>
    ''' Passed to every Protect and Unprotect call; data protected with different entropy fails to
    ''' decrypt, and the read helpers then fall back to empty records.
    ''' </summary>
    Private Shared ReadOnly Entropy As Byte() = Encoding.UTF8.GetBytes("VelratoTechnology/Activation/DeviceIdentity/v1")
    ''' <summary>
    ''' Serializes read-modify-write sequences inside this process only; nothing here locks across
    ''' processes.
    ''' </summary>
    Private Shared ReadOnly Gate As New Object()

    Friend Shared Function PersistenceSummary() As String
        ' A copy counts as ready when its secret field is at least 32 characters; generated
        ' secrets are 64 hex characters, so shorter values are ignored throughout.
        Dim fileReady As Boolean = ReadRecord()(1).Length >= 32
        Dim mirrorReady As Boolean = ReadMirror().Item1.Length >= 32
        Dim registryReady As Boolean = ReadRegistryRecord()(1).Length >= 32
        Return If(fileReady OrElse mirrorReady OrElse registryReady, "محفوظ", "احتياطي ثابت لويندوز") &
               " (file=" & fileReady.ToString() & " mirror=" & mirrorReady.ToString() & " registry=" & registryReady.ToString() & ")"
    End Function

    ''' <summary>
    ''' Returns accepted, secret, anchor and cloneAt in that order. It returns four empty strings
    ''' when nothing is stored, the blob exceeds the size cap, decryption fails, or the header or
    ''' field count is wrong; exceptions are traced by type name only.
    ''' </summary>
    Private Shared Function ReadRegistryRecord() As String()
        Try
            Dim bytes As Byte() = Nothing
            If RegistryReaderOverride IsNot Nothing Then
                bytes = RegistryReaderOverride.Invoke()
            ElseIf String.IsNullOrEmpty(StorePathOverride) AndAlso String.IsNullOrEmpty(MirrorPathOverride) Then
                ' Opens the 64-bit registry view explicitly, so the same key is used whether the
                ' process runs as 32-bit or 64-bit.
                Using baseKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                    Using key = baseKey.OpenSubKey(RegistryPath)
                        ' A value stored as anything other than a byte array yields Nothing
                        ' through TryCast, and the record then reads as empty.
                        If key IsNot Nothing Then bytes = TryCast(key.GetValue("Secret"), Byte())
                    End Using
                End Using
            End If
            ' Blobs over 16384 bytes are skipped before decryption is attempted.
            If bytes IsNot Nothing AndAlso bytes.Length <= 16384 Then
                Dim lines = Encoding.UTF8.GetString(ProtectedData.Unprotect(bytes, Entropy, DataProtectionScope.LocalMachine)).Split(ControlChars.Lf)
                ' Unlike the file reader, the registry record needs all five lines, and its fields
                ' are not trimmed.
                If lines.Length >= 5 AndAlso lines(0) = Header Then Return {lines(1), lines(2), lines(3), lines(4)}
            End If
        Catch ex As Exception
            Trace.WriteLine("Device registry unavailable: " & ex.GetType().Name)
        End Try
        Return {String.Empty, String.Empty, String.Empty, String.Empty}
    End Function

    Private Shared Function WriteRegistryRecord(accepted As String, secret As String, anchorText As String, cloneAt As String) As Boolean
        Try
            ' Uses the same five-line layout as the primary file, so ReadRegistryRecord can split
            ' it on line feeds.
            Dim record = Header & ControlChars.Lf & accepted & ControlChars.Lf & secret & ControlChars.Lf & anchorText & ControlChars.Lf & cloneAt
            Dim encrypted = ProtectedData.Protect(Encoding.UTF8.GetBytes(record), Entropy, DataProtectionScope.LocalMachine)
            If RegistryWriterOverride IsNot Nothing Then Return RegistryWriterOverride.Invoke(encrypted)
            ' With a path override set and no writer delegate, nothing is written and the call
            ' reports failure.
            If Not String.IsNullOrEmpty(StorePathOverride) OrElse Not String.IsNullOrEmpty(MirrorPathOverride) Then Return False
            Using baseKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                ' Writing under LocalMachine can be denied without elevated rights; the exception
                ' is caught below and the call returns False.
                Using key = baseKey.CreateSubKey(RegistryPath)
                    If key Is Nothing Then Return False
                    key.SetValue("Secret", encrypted, Microsoft.Win32.RegistryValueKind.Binary)
                End Using
            End Using
            ' Success is judged by reading the value back and comparing only the secret field.
            Return ReadRegistryRecord()(1) = secret
        Catch ex As Exception
            Trace.WriteLine("Device registry not written: " & ex.GetType().Name)
            Return False
        End Try
    End Function

    Private Shared ReadOnly Property StorePath As String
        Get
            If Not String.IsNullOrEmpty(StorePathOverride) Then Return StorePathOverride
            ' The primary file lives under the all-users application data folder, so every account
            ' on the machine resolves the same path.
            Dim dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "VelratoLic")
            Return Path.Combine(dir, "device-identity.dat")
        End Get
    End Property

    ''' <summary>النسخة المرآة الثانية تحت ProgramData القياسي.</summary>
    Private Shared ReadOnly Property MirrorPath As String
        Get
            If Not String.IsNullOrEmpty(MirrorPathOverride) Then Return MirrorPathOverride
            ' The mirror sits in a different folder from the primary file, so losing one directory
            ' leaves the other copy intact.
            Dim base = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Velrato Technology", "TelvaBex")
            Return Path.Combine(base, "Licenses", "device-identity.bin")
        End Get
    End Property

    ''' <summary>
    ''' Precedence: a primary file with a usable secret wins outright. Otherwise the registry wins
    ''' if it has a secret and the mirror is empty or agrees with it. Otherwise the mirror supplies
    ''' secret and anchor, with accepted and cloneAt blank. Otherwise the primary record is returned
    ''' as read. Example: file empty, mirror secret A, registry secret B, both 64 characters, gives
    ''' {"", A, mirror anchor, ""}.
    ''' </summary>
    Private Shared Function ReadEffectiveRecord() As String()
        Dim record = ReadRecord()
        If record(1).Length >= 32 Then Return record
        Dim mirror = ReadMirror()
        Dim registryRecord = ReadRegistryRecord()
        If registryRecord(1).Length >= 32 AndAlso (mirror.Item1.Length < 32 OrElse mirror.Item1 = registryRecord(1)) Then Return registryRecord
        If mirror.Item1.Length >= 32 Then Return {String.Empty, mirror.Item1, mirror.Item2, String.Empty}
        Return record
    End Function

    Friend Shared Function ReadAccepted() As String
        Dim accepted = ReadEffectiveRecord()(0)
        ' Only values with the ordinal "S2-" prefix are reported; any other stored value reads as
        ' empty.
        If Not accepted.StartsWith("S2-", StringComparison.Ordinal) Then Return String.Empty
        Return accepted
    End Function

    Friend Shared Sub WriteAccepted(fingerprint As String)
        SyncLock Gate
            Dim current = ReadEffectiveRecord()
            ' The mirror is left untouched because it stores no accepted fingerprint; the file and
            ' registry keep the effective secret, anchor and clone stamp.
            Write(fingerprint, current(1), current(2), current(3))
            WriteRegistryRecord(fingerprint, current(1), current(2), current(3))
        End SyncLock
    End Sub

    ''' <summary>
    ''' يقرأ سر الجهاز. وإن لم يوجد يولّده ويخزّنه في كلّ نسخة متاحة. إن
    ''' تعذّر حفظه في طبقة ثابتة يستخدم اشتقاقاً مطبوعاً غير مخزّن.
    ''' </summary>
    Friend Shared Function ReadOrCreateSecret(Optional machineGuid As String = Nothing) As String
        ' The whole read, repair or create sequence runs under Gate, so two callers in this
        ' process cannot generate different secrets.
        SyncLock Gate
            Dim current = ReadRecord()
            Dim effective = ReadEffectiveRecord()
            Dim mirror = ReadMirror()
            Dim registryRecord = ReadRegistryRecord()
            Dim secret = effective(1)
            If secret.Length < 32 Then secret = mirror.Item1
            If secret.Length < 32 Then secret = registryRecord(1)
            ' The anchor comes from the effective record first, then the mirror, then the
            ' registry; the first non-empty value wins.
            Dim anchorText = If(effective(2).Length > 0, effective(2), If(mirror.Item2.Length > 0, mirror.Item2, registryRecord(2)))
            ' When a secret exists, each copy that differs is rewritten so all copies converge;
            ' the write results are not checked on this path.
            If secret.Length >= 32 Then
                If current(1) <> secret Then Write(effective(0), secret, anchorText, effective(3))
                If mirror.Item1 <> secret OrElse mirror.Item2 <> anchorText Then WriteMirror(secret, anchorText)
                ' The registry is compared on all four joined fields against effective, so a
                ' differing fingerprint or clone stamp also triggers a rewrite.
                If String.Join(ControlChars.Lf.ToString(), registryRecord) <> String.Join(ControlChars.Lf.ToString(), effective) Then WriteRegistryRecord(effective(0), secret, anchorText, effective(3))
                Return secret
            End If

            ' 32 random bytes become 64 uppercase hex characters once BitConverter's dashes are
            ' removed, which clears the 32-character threshold.
            Dim fresh = New Byte(31) {}
            Using rng = RandomNumberGenerator.Create()
                rng.GetBytes(fresh)
            End Using
            secret = BitConverter.ToString(fresh).Replace("-", "")
            Write(effective(0), secret, anchorText, effective(3))
            WriteMirror(secret, anchorText)
            WriteRegistryRecord(effective(0), secret, anchorText, effective(3))
            ' The new secret is returned if any one copy reads it back; the others may stay stale
            ' until a later call repairs them.
            If ReadRecord()(1) = secret OrElse ReadMirror().Item1 = secret OrElse ReadRegistryRecord()(1) = secret Then Return secret

            ' لا يوجد موقع محمي-DPAPI قابل للكتابة في هذه البيئة.
            VelratoActivationLog.Note("Identity", "Secret", "NOT_PERSISTED")
            ' Reached only when no copy holds the new secret. Uses the supplied machineGuid, or
            ' the SilaDeviceIdentity value when none was passed; a blank result throws
            ' IOException.
            Dim stableIdentity = If(machineGuid, SilaDeviceIdentity.ReadMachineGuid())
            If String.IsNullOrWhiteSpace(stableIdentity) Then
                Throw New IOException("Stable Windows identity unavailable.")
            End If
            ' SHA-256 over a fixed prefix plus the trimmed, upper-cased identity gives the same 64
            ' hex characters on every call for that identity, and nothing is stored.
            Using sha = SHA256.Create()
                Return BitConverter.ToString(
                    sha.ComputeHash(Encoding.UTF8.GetBytes(
                        "VelratoTechnology/DeviceIdentity/WindowsFallback/v1/" & stableIdentity.Trim().ToUpperInvariant()))).Replace("-", "")
            End Using
        End SyncLock
    End Function

    Friend Shared Function ReadAnchor() As String
        SyncLock Gate
            ' The anchor follows the same copy precedence as the secret.
            Return ReadEffectiveRecord()(2)
        End SyncLock
    End Function

    Friend Shared Sub WriteAnchor(anchorText As String)
        SyncLock Gate
            Dim current = ReadEffectiveRecord()
            ' A Nothing anchor becomes an empty string in every copy; the mirror is rewritten too
            ' because it stores the anchor.
            Write(current(0), current(1), If(anchorText, ""), current(3))
            WriteMirror(current(1), If(anchorText, ""))
            WriteRegistryRecord(current(0), current(1), If(anchorText, ""), current(3))
        End SyncLock
    End Sub

    Friend Shared Function ReadCloneDetectedAt() As DateTime?
        ' The value is written as round-trip "o" text by ResetForClone. Parsing assumes and
        ' converts to UTC, and empty or unparsable text yields Nothing.
        Dim s = ReadEffectiveRecord()(3)
        If s.Length = 0 Then Return Nothing
        Dim dt As DateTime
        If DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, dt) Then
            Return dt
        End If
        Return Nothing
    End Function

    Friend Shared Sub ClearCloneDetected()
        SyncLock Gate
            Dim current = ReadEffectiveRecord()
            ' Does nothing when no stamp is set; the mirror has no clone field, so only the file
            ' and registry are rewritten.
            If current(3).Length = 0 Then Return
            Write(current(0), current(1), current(2), String.Empty)
            WriteRegistryRecord(current(0), current(1), current(2), String.Empty)
        End SyncLock
    End Sub

    Friend Shared Function ResetForClone(detectedAtUtc As DateTime) As String
        SyncLock Gate
            Dim current = ReadEffectiveRecord()
            Dim anchorText = current(2)
            ' The "o" format keeps full precision and the offset, so the read-back check below can
            ' be an exact string match.
            Dim cloneAt = detectedAtUtc.ToUniversalTime().ToString("o")
            ' Step one records the clone stamp under the old secret and verifies it in the primary
            ' file; if that fails, nothing is rotated and empty is returned.
            If Not Write(current(0), current(1), anchorText, cloneAt) OrElse ReadRecord()(3) <> cloneAt Then Return String.Empty

            Dim fresh = New Byte(31) {}
            Using rng = RandomNumberGenerator.Create()
                rng.GetBytes(fresh)
            End Using
            Dim secret = BitConverter.ToString(fresh).Replace("-", "")
            ' Step two replaces the secret and clears the accepted fingerprint, again verified in
            ' the primary file only; the mirror and registry follow without checks.
            If Not Write(String.Empty, secret, anchorText, cloneAt) OrElse ReadRecord()(1) <> secret Then Return String.Empty
            WriteMirror(secret, anchorText)
            WriteRegistryRecord(String.Empty, secret, anchorText, cloneAt)
            Return secret
        End SyncLock
    End Function

    ''' <summary>
    ''' Needs only three lines; anchor and cloneAt default to empty for shorter records, and all
    ''' fields are trimmed.
    ''' </summary>
    Private Shared Function ReadRecord() As String()
        Try
            If File.Exists(StorePath) Then
                Dim lines = DecodeLines(StorePath)
                If lines.Length >= 3 AndAlso lines(0) = Header Then
                    Return {lines(1).Trim(), lines(2).Trim(),
                            If(lines.Length >= 4, lines(3).Trim(), String.Empty),
                            If(lines.Length >= 5, lines(4).Trim(), String.Empty)}
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine("Device identity store unreadable: " & ex.GetType().Name)
        End Try
        Return {String.Empty, String.Empty, String.Empty, String.Empty}
    End Function

    Private Shared Function ReadMirror() As Tuple(Of String, String)
        Try
            If File.Exists(MirrorPath) Then
                Dim lines = DecodeLines(MirrorPath)
                ' Mirror layout is header, secret, anchor, and the anchor line is optional.
                If lines.Length >= 2 AndAlso lines(0) = Header Then
                    Return Tuple.Create(lines(1).Trim(), If(lines.Length >= 3, lines(2).Trim(), String.Empty))
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine("Device identity mirror unreadable: " & ex.GetType().Name)
        End Try
        Return Tuple.Create(String.Empty, String.Empty)
    End Function

    ''' <summary>
    ''' Throws on a missing file or a decryption failure, and callers catch that. Splitting on line
    ''' feed alone leaves any carriage return inside a field, which the file readers trim.
    ''' </summary>
    Friend Shared Function DecodeLines(path As String) As String()
        Dim plain = ProtectedData.Unprotect(File.ReadAllBytes(path), Entropy, DataProtectionScope.LocalMachine)
        Return Encoding.UTF8.GetString(plain).Split(ControlChars.Lf)
    End Function

    ''' <summary>
    ''' Writes arbitrary lines with the same protection as the store; a failure is only traced,
    ''' because the Boolean result is dropped.
    ''' </summary>
    Friend Shared Sub WritePlainLines(path As String, lines As IEnumerable(Of String))
        WriteProtected(path, String.Join(ControlChars.Lf.ToString(), lines), "plain")
    End Sub

    Private Shared Function Write(accepted As String, secret As String, anchorText As String, cloneAt As String) As Boolean
        ' Writes the five-line layout that ReadRecord parses.
        Return WriteProtected(StorePath, Header & ControlChars.Lf & accepted & ControlChars.Lf & secret & ControlChars.Lf & anchorText & ControlChars.Lf & cloneAt, "store")
    End Function

    Private Shared Sub WriteMirror(secret As String, anchorText As String)
        WriteProtected(MirrorPath, Header & ControlChars.Lf & secret & ControlChars.Lf & anchorText, "mirror")
    End Sub

    Private Shared Function WriteProtected(target As String, text As String, label As String) As Boolean
        ' A unique temp name beside the target keeps the swap on the same volume, and concurrent
        ' writers never share a temp file.
        Dim temp = target & "." & Guid.NewGuid().ToString("N") & ".tmp"
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.WriteAllBytes(temp,
                               ProtectedData.Protect(
                                   Encoding.UTF8.GetBytes(text),
                                   Entropy,
                                   DataProtectionScope.LocalMachine))
            If File.Exists(target) Then
                ' Replace swaps new content over an existing target without keeping a backup; Move
                ' is used when no target exists, since Replace requires one.
                File.Replace(temp, target, Nothing)
            Else
                File.Move(temp, target)
            End If
            ' Success means the target decrypts back to exactly the text that was written.
            Return String.Join(ControlChars.Lf.ToString(), DecodeLines(target)) = text
        Catch ex As Exception
            Trace.WriteLine("Device identity " & label & " not written: " & ex.GetType().Name)
            Return False
        Finally
            ' Removes the temp file if the swap did not consume it; errors during this cleanup are
            ' ignored.
            Try
                If File.Exists(temp) Then File.Delete(temp)
            Catch
            End Try
        End Try
    End Function

End Class

''' <summary>
''' سجلّ تشخيصي لأحداث التفعيل. يوقّت كلّ سطر تلقائياً بتاريخ+وقت UTC،
''' ويتدوّر تلقائياً بحدّ معروف كي لا ينمو بلا حدود.
''' </summary>
Public NotInheritable Class VelratoActivationLog
    ''' <summary>الحدّ التقريبي للسجل قبل التدوير.</summary>
    Private Const RollThresholdBytes As Long = 1024 * 1024

    ''' <summary>
    ''' يتيح نقل موقع السجل إلى مجلد آخر بدل المسار الافتراضي. تبقى فارغة
    ''' في الإنتاج.
    ''' </summary>
    Friend Shared LogDirectoryOverride As String

    ''' <summary>
    ''' Shared by Append, Note and ReadTailLines, so rolling, appending and tail reads never
    ''' interleave within this process.
    ''' </summary>
    Private Shared ReadOnly Gate As New Object()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' يلحق سطراً واحداً للمسار والعملية والكود المعاد وكود SQL الخام وكود
    ''' السحابة المقابل. لا يُسجَّل المفتاح الأصلي أبداً بل مجرد بادئة مُمَوَّهة.
    ''' </summary>
    Public Shared Sub Append(route As String, operation As String, serverCode As String, Optional sqlErrorNumber As Integer = 0, Optional cloudServerCode As String = Nothing)
        ' A line with neither a server code nor a cloud code is skipped entirely.
        If String.IsNullOrWhiteSpace(serverCode) AndAlso String.IsNullOrWhiteSpace(cloudServerCode) Then Return
        Try
            SyncLock Gate
                ' The directory defaults to the per-user local application data folder; the
                ' override replaces the whole directory.
                Dim dir = If(LogDirectoryOverride, System.IO.Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "Logs"))
                Dim logPath = System.IO.Path.Combine(dir, "activation.log")
                System.IO.Directory.CreateDirectory(dir)
                Dim sb As New System.Text.StringBuilder()
                ' The timestamp is UTC with a literal Z. Route and operation pass through Token
                ' and codes through Masked, so free text never reaches the file verbatim.
                sb.Append(DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)).Append("Z")
                sb.Append(" route=").Append(Token(route))
                sb.Append(" op=").Append(Token(operation))
                sb.Append(" code=").Append(Masked(serverCode))
                ' كود SQL الخام يُكتب مباشرة (ليس سرّاً، بل رقماً تشخيصياً عاماً).
                If sqlErrorNumber <> 0 Then
                    sb.Append(" sql=").Append(sqlErrorNumber.ToString(Globalization.CultureInfo.InvariantCulture))
                End If
                ' الكود الخادمي للسحابة الموازي يُكتب كذلك، مُمَوَّهاً، عندما يُمرَّر.
                If Not String.IsNullOrEmpty(cloudServerCode) Then
                    sb.Append(" cloud=").Append(Masked(cloudServerCode))
                End If
                ' Rolling happens before the append, so the new line lands in a fresh file once
                ' the old one exceeds the threshold.
                RollIfNeeded(logPath)
                ' UTF-8 without a byte-order mark, so appended lines never embed a BOM.
                System.IO.File.AppendAllText(logPath, sb.ToString() & Environment.NewLine, New System.Text.UTF8Encoding(False))
            End SyncLock
        Catch ex As Exception
            Diagnostics.Trace.WriteLine("Activation log append skipped. ErrorType=" & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' تسجّل حدثاً تشخيصياً بلا مفتاح، مع تفاصيل من قائمة مفاتيح مسموحة فقط.
    ''' </summary>
    Public Shared Sub Note(route As String, operation As String, reason As String, Optional detail As String = Nothing)
        ' يجب ألا يكون تعذّر التشخيص سبباً لفشل عمليّة التفعيل؛ مسار الدالة
        ' بأكمله محاط بـ Try/Catch مستقلّ.
        Try
            SyncLock Gate
                Dim dir = If(LogDirectoryOverride, System.IO.Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "Logs"))
                Dim logPath = System.IO.Path.Combine(dir, "activation.log")
                System.IO.Directory.CreateDirectory(dir)
                Dim line = DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "Z" &
                           " route=" & Token(route) &
                           " op=" & Token(operation) &
                           " reason=" & DiagnosticIdentifier(reason)

                ' Only allowlisted detail keys are written: numeric counters,
                ' the first 8 hex chars of hashes, exception type names and
                ' boolean flags. Unknown keys are dropped.
                For Each pair In (If(detail, String.Empty)).Split(" "c)
                    Dim kv = pair.Split("="c)
                    If kv.Length <> 2 Then Continue For
                    Select Case kv(0)
                        Case "count", "folders"   ' non-negative counters only
                            Dim n As Integer
                            ' Example: "count=5" writes " count=5", while "count=-1" or
                            ' "count=abc" are dropped.
                            If Integer.TryParse(kv(1), n) AndAlso n >= 0 Then
                                line &= " " & kv(0) & "=" & n.ToString(Globalization.CultureInfo.InvariantCulture)
                            End If
                        Case "hashNow", "oldHash", "newHash"   ' first 8 hex chars only
                            Dim v = kv(1)
                            ' Hash values must be all hex and at least 8 characters long;
                            ' "newHash=ABCDEF0123" writes " newHash=ABCDEF01".
                            If v.Length >= 8 AndAlso System.Text.RegularExpressions.Regex.IsMatch(v, "\A[0-9A-Fa-f]+\z") Then
                                line &= " " & kv(0) & "=" & v.Substring(0, 8)
                            End If
                        Case "error"   ' exception type name only
                            ' The ordinal suffix check runs first, then the identifier filter, so
                            ' a type name longer than 80 characters becomes UNCLASSIFIED.
                            If kv(1).EndsWith("Exception", StringComparison.Ordinal) Then
                                line &= " error=" & DiagnosticIdentifier(kv(1))
                            End If
                        Case "file", "mirror", "registry"   ' boolean flags only
                            ' Only the exact strings "True" and "False", which match
                            ' Boolean.ToString output, pass.
                            If kv(1) = "True" OrElse kv(1) = "False" Then
                                line &= " " & kv(0) & "=" & kv(1)
                            End If
                    End Select
                Next

                RollIfNeeded(logPath)
                System.IO.File.AppendAllText(logPath, line & Environment.NewLine, New System.Text.UTF8Encoding(False))
            End SyncLock
        Catch ex As Exception
            Diagnostics.Trace.WriteLine("Activation diagnostic skipped. ErrorType=" & ex.GetType().Name)
        End Try
    End Sub

    Private Shared Function DiagnosticIdentifier(value As String) As String
        Dim clean = If(value, String.Empty)
        ' Accepts one leading letter followed by up to 79 letters, digits, underscores or dots, 80
        ' characters in all. Anything else, including empty or null input, logs as UNCLASSIFIED.
        If Not System.Text.RegularExpressions.Regex.IsMatch(clean, "\A[A-Za-z][A-Za-z0-9_.]{0,79}\z") Then
            Return "UNCLASSIFIED"
        End If
        Return clean
    End Function

    ''' <summary>
    ''' يقرأ آخر أسطر السجل من ذيله (آخر 64 كيلوبايت) دون تحميل الملف كاملاً
    ''' في الذاكرة.
    ''' </summary>
    Public Shared Function ReadTailLines(maximumLines As Integer) As String()
        ' A non-positive request returns an empty array without touching the file.
        If maximumLines <= 0 Then Return Array.Empty(Of String)()
        Try
            SyncLock Gate
                Dim logPath = System.IO.Path.Combine(
                    If(LogDirectoryOverride, System.IO.Path.Combine(
                        Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                        "TelvaBex", "Logs")),
                    "activation.log")
                If Not System.IO.File.Exists(logPath) Then Return Array.Empty(Of String)()
                ' FileShare.ReadWrite lets the tail be read while another handle holds the log
                ' open for writing.
                Using stream = New System.IO.FileStream(
                    logPath, System.IO.FileMode.Open, System.IO.FileAccess.Read,
                    System.IO.FileShare.ReadWrite)
                    Dim start As Long = 0
                    Const maximumTailBytes As Long = 64 * 1024
                    ' Example: for a 100 KiB file, start is 102400 − 65536 = 36864, so only the
                    ' final 64 KiB is decoded.
                    If stream.Length > maximumTailBytes Then start = stream.Length - maximumTailBytes
                    stream.Seek(start, System.IO.SeekOrigin.Begin)
                    Using reader = New System.IO.StreamReader(stream, System.Text.Encoding.UTF8)
                        Dim text = reader.ReadToEnd()
                        ' When reading from mid-file, the partial first line, including any split
                        ' UTF-8 character, is discarded up to the first line feed.
                        If start > 0 Then
                            Dim firstBreak = text.IndexOf(vbLf, StringComparison.Ordinal)
                            If firstBreak >= 0 Then text = text.Substring(firstBreak + 1)
                        End If
                        ' Empty lines are removed, so maximumLines counts non-empty lines only.
                        Dim lines = text.Split({vbCrLf, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
                        If lines.Length <= maximumLines Then Return lines
                        Dim slice(maximumLines - 1) As String
                        ' Example: 10 lines with maximumLines 3 copies indices 7 to 9.
                        Array.Copy(lines, lines.Length - maximumLines, slice, 0, maximumLines)
                        Return slice
                    End Using
                End Using
            End SyncLock
        Catch
            ' Any I/O failure returns an empty result instead of an exception.
            Return Array.Empty(Of String)()
        End Try
    End Function

    ''' <summary>
    ''' يموّه القيمة: يقصّها عند أول '|' ثم يأخذ أول ثلاثة أحرف ويلحق علامة
    ''' حذف.
    ''' </summary>
    Friend Shared Function Masked(value As String) As String
        ' Examples: "ABCDEF|x" gives "ABC…", "AB" gives "AB…", and null or "|x" gives "-".
        Dim clean = If(value, String.Empty).Trim()
        Dim cut = clean.IndexOf("|"c)
        If cut >= 0 Then clean = clean.Substring(0, cut)
        If clean.Length = 0 Then Return "-"
        If clean.Length <= 3 Then Return clean & "…"
        Return clean.Substring(0, 3) & "…"
    End Function

    Private Shared Sub RollIfNeeded(logPath As String)
        If Not System.IO.File.Exists(logPath) Then Return
        ' Example: at exactly 1,048,576 bytes the log does not roll. One byte more and the file
        ' moves to activation.log.1, replacing any older roll, so at most two files exist.
        If New System.IO.FileInfo(logPath).Length <= RollThresholdBytes Then Return
        Dim rolled = logPath & ".1"
        If System.IO.File.Exists(rolled) Then System.IO.File.Delete(rolled)
        System.IO.File.Move(logPath, rolled)
    End Sub

    Private Shared Function Token(value As String) As String
        Dim sb As New System.Text.StringBuilder()
        ' Keeps letters, digits, hyphens and underscores from the trimmed input and stops at 24
        ' kept characters; " get key! " becomes "getkey".
        For Each c In (If(value, String.Empty)).Trim()
            If Char.IsLetterOrDigit(c) OrElse c = "-"c OrElse c = "_"c Then
                sb.Append(c)
            End If
            If sb.Length >= 24 Then Exit For
        Next
        Dim result = sb.ToString()
        ' An empty result logs as "-", so every field still has a value.
        If result.Length = 0 Then
            Return "-"
        End If
        Return result
    End Function
End Class
