' Gathers a bounded support snapshot of the machine, the open SQL Server database, program
' settings and recent local logs, and returns each as a named UTF-8 text part. CaptureRequest
' reads application globals into a request. Collect passes that request through a fixed sequence
' of builders via AppendPart. Each builder fills a StringBuilder, and AppendPart strips control
' characters, cuts the text from the front to fit a per-part budget and a shared total budget,
' then adds it. Sanitize masks password- and token-style pairs and the current Windows user name
' in values taken from the environment, database or files. A failing builder yields a short line
' naming the exception type instead of throwing.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Public NotInheritable Class ZaldaTorEnvironmentSnapshot
    ''' <summary>
    ''' Per-part cap of 1 MiB (1,048,576 bytes), applied to the UTF-8 bytes of one part before the
    ''' shared total is checked.
    ''' </summary>
    Private Const MaximumFileBytes As Long = 1024 * 1024
    ''' <summary>
    ''' Shared cap of 5 MiB (5,242,880 bytes) across all parts, consumed in the order Collect
    ''' appends them.
    ''' </summary>
    Private Const MaximumTotalBytes As Long = 5 * 1024 * 1024
    Private Const SqlTimeoutSeconds As Integer = 10
    ''' <summary>
    ''' Number of newest diagnostics files included. Each one is further limited to TailLinesPerFile
    ''' lines.
    ''' </summary>
    Private Const RecentDiagnosticsCount As Integer = 10
    Private Const TailLinesPerFile As Integer = 120

    ''' <summary>
    ''' Matched against settings column names, not values, so matching columns are dropped whole.
    ''' The pattern is unanchored except for "key$". "UserPassword" matches on "pass" and
    ''' "ActivationKey" matches on "key$", but "KeyboardLayout" matches none of the alternatives.
    ''' </summary>
    Private Shared ReadOnly SecretColumnPattern As New Regex("pass|pwd|token|secret|apikey|key$|connection", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    ''' <summary>
    ''' Ordinal, case-sensitive set that must list exactly the part names passed to AppendPart in
    ''' Collect, so that IsSnapshotFile recognises every generated part.
    ''' </summary>
    Private Shared ReadOnly SnapshotFileNames As New HashSet(Of String)(StringComparer.Ordinal) From {
        "بيئة-الجهاز.txt",
        "حالة-القاعدة.txt",
        "إعدادات-البرنامج.txt",
        "تشخيصات-أخيرة.txt",
        "أخطاء-بدء-التشغيل.txt",
        "سجل-الأداء-الأخير.txt",
        "سجل-خدمة-سيلا.txt"}

    ''' <summary>
    ''' All members are Shared, and the private constructor prevents creating instances.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Only the final path segment is compared, so "C:\x\بيئة-الجهاز.txt" matches. A null name
    ''' becomes empty and returns False.
    ''' </summary>
    Public Shared Function IsSnapshotFile(fileName As String) As Boolean
        Return SnapshotFileNames.Contains(IO.Path.GetFileName(If(fileName, String.Empty)))
    End Function

    ''' <summary>
    ''' Parts are built in this order, and the order matters: once the 5 MiB total is used up, later
    ''' parts are shortened or skipped. The first three lambdas capture the request, while the last
    ''' four builders read only local files and services.
    ''' </summary>
    Public Shared Function Collect(request As ZaldaTorEnvironmentSnapshotRequest) As List(Of KeyValuePair(Of String, Byte()))
        Dim result As New List(Of KeyValuePair(Of String, Byte()))()
        Dim totalBytes As Long = 0
        AppendPart(result, totalBytes, "بيئة-الجهاز.txt", Function() BuildMachineText(request))
        AppendPart(result, totalBytes, "حالة-القاعدة.txt", Function() BuildDatabaseText(request))
        AppendPart(result, totalBytes, "إعدادات-البرنامج.txt", Function() BuildSettingsText(request))
        AppendPart(result, totalBytes, "تشخيصات-أخيرة.txt", AddressOf BuildRecentDiagnosticsText)
        AppendPart(result, totalBytes, "أخطاء-بدء-التشغيل.txt", AddressOf BuildStartupErrorsText)
        AppendPart(result, totalBytes, "سجل-الأداء-الأخير.txt", AddressOf BuildPerformanceLogText)
        AppendPart(result, totalBytes, "سجل-خدمة-سيلا.txt", AddressOf BuildServiceLogText)
        Return result
    End Function

    ''' <summary>
    ''' Each field is filled inside its own Try. A failure reading one global leaves that property
    ''' at its default and does not stop the rest.
    ''' </summary>
    Public Shared Function CaptureRequest() As ZaldaTorEnvironmentSnapshotRequest
        Dim request As New ZaldaTorEnvironmentSnapshotRequest()

        Try
            request.ProductVersion = Application.ProductVersion
        Catch
        End Try
        Try
            request.BrandName = Convert.ToString(VelratoName)
        Catch
        End Try
        Try
            request.ShellMode = VelratoMainShellModeResolver.Resolve().ToString()
        Catch
        End Try
        Try
            ' With a modern license, the license kind is reported, or a fixed "unspecified" text
            ' when it is blank. Otherwise one of two fixed texts is chosen, depending on whether a
            ' legacy activation key is present.
            request.LicenseKindText = If(GlobalVariables.IsModernLicense,
                If(String.IsNullOrWhiteSpace(GlobalVariables.ModernLicenseKind), "غير محدد", GlobalVariables.ModernLicenseKind),
                If(String.IsNullOrWhiteSpace(GlobalVariables.ActivationKeyCode), "بدون تفعيل", "تفعيل محلي قديم"))
        Catch
        End Try
        Try
            Dim currentDatabaseName = Convert.ToString(DataBaseName).Trim()
            request.DatabaseName = currentDatabaseName
            ' The connection string is set only when a database name is present. An empty
            ' ConnectionString makes both database-dependent builders emit a single "no database
            ' open" line.
            If currentDatabaseName.Length > 0 Then
                request.ConnectionString = SilaDatabaseBackupService.ConnectionFor(
                    Convert.ToString(ServerName),
                    Convert.ToString(AccessPort),
                    currentDatabaseName,
                    Convert.ToString(UserID),
                    Convert.ToString(UserPassword),
                    My.Settings.name_sa <> "")
            End If
        Catch
            ' Clears any half-built connection string so the database builders take their
            ' no-database branch instead of trying to connect.
            request.ConnectionString = String.Empty
        End Try

        Return request
    End Function

    ''' <summary>
    ''' Masks secrets and shortens one value for safe inclusion in the snapshot. The result is never
    ''' longer than 2000 characters.
    ''' </summary>
    Friend Shared Function Sanitize(text As String) As String
        Dim value = If(text, String.Empty)
        If value.Length = 0 Then Return value
        ' Masks connection-string style pairs up to the next semicolon or line end. For example,
        ' "Server=s;Password=a b;" becomes "Server=s;Password=***;". The captured keyword keeps
        ' its original case.
        value = Regex.Replace(value, "(?i)(password|pwd)\s*=\s*[^;\r\n]*", "$1=***")
        ' Masks "key: value" or "key=value" pairs up to whitespace or a separator. For example,
        ' "token: abc123 ok" becomes "token=*** ok", and "api-key=xyz" becomes "api-key=***".
        value = Regex.Replace(value, "(?i)\b(token|secret|apikey|api[- _]?key|password|pwd)\b\s*[=:]\s*[^\s;,}\r\n]+", "$1=***")
        Dim currentUser = Environment.UserName
        If Not String.IsNullOrWhiteSpace(currentUser) Then
            ' Escaped so that characters in the user name are matched literally. Every occurrence
            ' in any case becomes "<user>", which also covers profile paths such as C:\Users\name.
            value = Regex.Replace(value, Regex.Escape(currentUser), "<user>", RegexOptions.IgnoreCase)
        End If
        If value.Length > 2000 Then value = value.Substring(0, 2000)
        Return value
    End Function

    ''' <summary>
    ''' The outer Try swallows every exception, so Collect never fails because of one part.
    ''' totalBytes is ByRef so that successive calls share one running budget.
    ''' </summary>
    Private Shared Sub AppendPart(target As List(Of KeyValuePair(Of String, Byte())), ByRef totalBytes As Long, fileName As String, build As Func(Of StringBuilder))
        Try
            ' Once the budget is reached, this and every later part are skipped entirely.
            If totalBytes >= MaximumTotalBytes Then Return
            Dim text As StringBuilder = Nothing
            Try
                text = build.Invoke()
            Catch ex As Exception
                text = New StringBuilder()
                ' A builder that throws is replaced by a single line holding the exception type
                ' name, so its part still appears in the snapshot.
                text.AppendLine("تعذر جمع هذا الجزء: " & ex.GetType().Name)
            End Try
            If text Is Nothing Then Return

            ' Removes C0 control characters except tab, LF and CR, plus DEL and the C1 range. Line
            ' breaks survive for TailBytes to cut on.
            Dim sanitizedText = Regex.Replace(text.ToString(), "[\x00-\x08\x0B\x0C\x0E-\x1F\x7F-\x9F]", String.Empty)
            Dim bytes = TailBytes(sanitizedText, MaximumFileBytes)
            If bytes.Length = 0 Then Return
            ' Re-cuts the text to fit the remaining total. For example, with 4,500,000 bytes
            ' already used and an 800,000-byte part, 4,500,000 + 800,000 exceeds 5,242,880, so the
            ' part is re-tailed to 742,880 bytes.
            If totalBytes + bytes.Length > MaximumTotalBytes Then
                bytes = TailBytes(sanitizedText, Math.Max(0L, MaximumTotalBytes - totalBytes))
                If bytes.Length = 0 Then Return
            End If
            target.Add(New KeyValuePair(Of String, Byte())(fileName, bytes))
            totalBytes += bytes.Length
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the end of the text, starting at a line boundary. If the text fits, all of its bytes
    ''' are returned. Otherwise the cut starts at the first LF byte within the last maximumBytes.
    ''' The result begins with that LF, and it is empty when the window has no LF at all. Cutting at
    ''' LF (byte 10) never splits a multi-byte UTF-8 character.
    ''' </summary>
    Private Shared Function TailBytes(text As String, maximumBytes As Long) As Byte()
        If String.IsNullOrEmpty(text) Then Return Array.Empty(Of Byte)()
        Dim utf8 As New System.Text.UTF8Encoding(encoderShouldEmitUTF8Identifier:=False)
        Dim bytes = utf8.GetBytes(text)
        If bytes.Length <= maximumBytes Then Return bytes
        Dim desiredLength = CInt(Math.Min(maximumBytes, bytes.Length))
        ' For example, with 1,500,000 bytes and a cap of 1,048,576, the scan starts at 451,424 and
        ' moves forward to the next LF byte.
        Dim start = bytes.Length - desiredLength
        While start < bytes.Length AndAlso bytes(start) <> 10
            start += 1
        End While
        If start >= bytes.Length Then Return Array.Empty(Of Byte)()
        ' VB array bounds are inclusive, so the array holds bytes.Length - start bytes.
        Dim result(bytes.Length - start - 1) As Byte
        Array.Copy(bytes, start, result, 0, result.Length)
        Return result
    End Function

    Private Shared Function SanitizedLines(raw As String) As IEnumerable(Of String)
        ' Splitting on CR and LF separately with RemoveEmptyEntries keeps CRLF from producing
        ' blank lines, and it also drops genuinely blank lines. Each line passes through Sanitize,
        ' so it is also capped at 2000 characters.
        Return (If(raw, String.Empty)).Split({ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(line) Sanitize(line.TrimEnd))
    End Function

    ''' <summary>
    ''' Writes a title line, a count line and the last TailLinesPerFile non-empty lines of a UTF-8
    ''' file. A missing file or a read failure produces a single line instead.
    ''' </summary>
    Private Shared Sub AppendFileTail(text As StringBuilder, title As String, filePath As String)
        Try
            If String.IsNullOrWhiteSpace(filePath) OrElse Not IO.File.Exists(filePath) Then
                text.AppendLine(title & ": لا يوجد")
                Return
            End If
            text.AppendLine(title & ": " & Sanitize(filePath))
            Dim lines As IEnumerable(Of String) = SanitizedLines(IO.File.ReadAllText(filePath, Encoding.UTF8))
            ' For example, 500 lines skip 380 and keep 120, while 50 lines skip none. Count()
            ' forces the lazy query once, and ToArray runs it again.
            Dim selectedLines As String() = lines.Skip(Math.Max(0, lines.Count() - TailLinesPerFile)).ToArray()
            text.AppendLine("عدد الأسطر المعروضة من نهاية الملف: " & selectedLines.Length.ToString(CultureInfo.InvariantCulture))
            For Each line In selectedLines
                text.AppendLine(line)
            Next
        Catch ex As Exception
            text.AppendLine(title & ": تعذر القراءة (" & ex.GetType().Name & ")")
        End Try
    End Sub

    Private Shared Function BuildMachineText(request As ZaldaTorEnvironmentSnapshotRequest) As StringBuilder
        Dim text As New StringBuilder()
        ' Local time in a fixed, culture-independent format heads the machine part.
        text.AppendLine("بيئة الجهاز — " & DateTime.Now.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture))
        text.AppendLine("البرنامج: " & Sanitize(request.BrandName) & " " & Sanitize(request.ProductVersion))
        text.AppendLine("نوع الترخيص: " & Sanitize(request.LicenseKindText))
        text.AppendLine("واجهة العمل: " & Sanitize(request.ShellMode))
        text.AppendLine("الجهاز: " & Sanitize(Environment.MachineName))
        text.AppendLine("المنطقة الزمنية: " & Sanitize(TimeZoneInfo.Local.Id))
        ' Absent inventory values print a fixed "unknown" text, and numbers use invariant
        ' formatting.
        Dim inventory As SilaClientDeviceInventory = VelratoClientDiagnosticsReporter.CollectInventory()
        text.AppendLine("المعالج: " & Sanitize(inventory.CpuModel))
        text.AppendLine("الأنوية: " & If(inventory.Cores.HasValue, inventory.Cores.Value.ToString(CultureInfo.InvariantCulture), "غير معروف"))
        text.AppendLine("الذاكرة (م.ب): " & If(inventory.MemoryMb.HasValue, inventory.MemoryMb.Value.ToString(CultureInfo.InvariantCulture), "غير معروف"))
        text.AppendLine("قرص النظام (ج.ب): " & If(inventory.DiskTotalGb.HasValue, inventory.DiskTotalGb.Value.ToString(CultureInfo.InvariantCulture), "غير معروف") & " — متاح: " & If(inventory.DiskFreeGb.HasValue, inventory.DiskFreeGb.Value.ToString(CultureInfo.InvariantCulture), "غير معروف"))
        text.AppendLine("نظام التشغيل: " & Sanitize(inventory.OsVersion))
        text.AppendLine(".NET: " & Sanitize(inventory.DotNetVersion))
        text.AppendLine("DPI: " & If(inventory.ScreenDpi.HasValue, inventory.ScreenDpi.Value.ToString(CultureInfo.InvariantCulture), "غير معروف"))
        Return text
    End Function

    ''' <summary>
    ''' Any failure to open the connection here is not caught locally. It reaches AppendPart, which
    ''' replaces this whole part with the exception type line. Each later query has its own handler,
    ''' so a single failing query only costs its own line.
    ''' </summary>
    Private Shared Function BuildDatabaseText(request As ZaldaTorEnvironmentSnapshotRequest) As StringBuilder
        Dim text As New StringBuilder()
        If String.IsNullOrWhiteSpace(request.ConnectionString) Then
            text.AppendLine("لا توجد قاعدة مفتوحة عند جمع اللقطة.")
            Return text
        End If
        text.AppendLine("حالة القاعدة — " & Sanitize(request.DatabaseName))
        Using sql As New SqlConnection(request.ConnectionString)
            sql.Open()
            Try
                Dim permissionsReport = SilaPermissionPriorPolicyStore.ReadSafeDiagnostic(sql, Nothing)
                ' An empty diagnostic string is reported as a fixed "healthy" text. Otherwise the
                ' returned text is printed as is.
                text.AppendLine("فحص سلامة الصلاحيات: " & If(permissionsReport = String.Empty, "سليم", permissionsReport))
            Catch ex As Exception
                text.AppendLine("فحص سلامة الصلاحيات: تعذر الفحص (" & ex.GetType().Name & ")")
            End Try
            AppendScalar(text, sql, "SELECT N'إصدار SQL Server: ' + CONVERT(nvarchar(128),SERVERPROPERTY('ProductVersion')) + N' — ' + CONVERT(nvarchar(128),SERVERPROPERTY('Edition'));")
            AppendScalar(text, sql, "SELECT N'مستوى التوافق: ' + CONVERT(nvarchar(10),compatibility_level) FROM sys.databases WHERE database_id=DB_ID();")
            ' The table read sits inside sp_executesql, so the batch still compiles when the table
            ' or the VerNumber column is missing, and the IF branch answers instead.
            AppendScalar(text, sql, "IF OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'VerNumber') IS NULL SELECT N'غير معروف'; ELSE EXEC sys.sp_executesql N'SELECT TOP(1) CONVERT(nvarchar(100),VerNumber) FROM dbo.TblProgSetting;';", "إصدار قاعدة البرنامج (VerNumber): ")
            ' If the migration table is absent, the grid prints a single row with a placeholder
            ' message.
            AppendGrid(text, sql, "آخر 30 صفًا من سجل الترقيات (TblSchemaMigration)",
                       "IF OBJECT_ID(N'dbo.TblSchemaMigration',N'U') IS NULL SELECT N'الجدول غير موجود بعد' AS [المفتاح]; ELSE EXEC sys.sp_executesql N'SELECT TOP(30) CONVERT(nvarchar(100),MigrationKey) AS [المفتاح], CONVERT(nvarchar(100),ApplicationVersion) AS [الإصدار], CONVERT(nvarchar(30),AppliedAt,120) AS [التاريخ], AppliedUser AS [المستخدم] FROM dbo.TblSchemaMigration ORDER BY AppliedAt DESC;';")
            AppendGrid(text, sql, "أحجام ملفات القاعدة",
                       "SELECT name AS [الملف], CONVERT(decimal(18,2),size*8.0/1024) AS [الحجم م.ب], type_desc AS [النوع] FROM sys.database_files ORDER BY type_desc DESC, name;")
            ' Reads from msdb for the current database name. Lacking permission there fails only
            ' this grid.
            AppendGrid(text, sql, "آخر نسخ احتياطية",
                       "SELECT TOP(3) CONVERT(nvarchar(30),backup_finish_date,120) AS [الانتهاء], CASE type WHEN 'D' THEN N'كاملة' WHEN 'I' THEN N'تفاضلية' WHEN 'L' THEN N'سجل' ELSE type END AS [النوع] FROM msdb.dbo.backupset WHERE database_name=DB_NAME() ORDER BY backup_finish_date DESC;")
            Try
                Dim deviceClaim As SilaMainDeviceClaimSnapshot = SilaMainDeviceClaimRepository.Read(sql)
                If deviceClaim Is Nothing Then
                    text.AppendLine("الجهاز الرئيسي: غير معروف")
                Else
                    ' Reports whether the stored main-device claim belongs to this machine's
                    ' fingerprint. Otherwise it shows the claim state as evaluated at the current
                    ' UTC time.
                    text.AppendLine("الجهاز الرئيسي: " & If(SilaMainDeviceClaimPolicy.IsOwnedBy(deviceClaim, SilaMainDeviceIdentity.Fingerprint), "هذا الجهاز", "جهاز آخر (" & Sanitize(SilaMainDeviceClaimPolicy.StateText(deviceClaim, DateTime.UtcNow, SilaMainDeviceIdentity.Fingerprint)) & ")"))
                End If
            Catch ex As Exception
                text.AppendLine("الجهاز الرئيسي: تعذر القراءة (" & ex.GetType().Name & ")")
            End Try
        End Using
        Return text
    End Function

    ''' <summary>
    ''' Writes the first column of the first row, prefixed when a prefix is given. A Nothing prefix
    ''' concatenates as empty, and a NULL or missing result prints as an empty value.
    ''' </summary>
    Private Shared Sub AppendScalar(text As StringBuilder, connection As SqlConnection, sql As String, Optional prefix As String = Nothing)
        Try
            Using command As New SqlCommand(sql, connection) With {.CommandTimeout = SqlTimeoutSeconds}
                Dim value = command.ExecuteScalar()
                text.AppendLine(prefix & Sanitize(Convert.ToString(value, CultureInfo.InvariantCulture)))
            End Using
        Catch ex As Exception
            text.AppendLine(prefix & "تعذر القراءة (" & ex.GetType().Name & ")")
        End Try
    End Sub

    ''' <summary>
    ''' The title is written before querying, so on failure a second title line carries the error.
    ''' </summary>
    Private Shared Sub AppendGrid(text As StringBuilder, connection As SqlConnection, title As String, sql As String)
        Try
            text.AppendLine(title & ":")
            Using command As New SqlCommand(sql, connection) With {.CommandTimeout = SqlTimeoutSeconds}
                Using reader = command.ExecuteReader()
                    If Not reader.HasRows Then
                        text.AppendLine("  (لا صفوف)")
                        Return
                    End If
                    Dim rows As Integer = 0
                    While reader.Read()
                        rows += 1
                        Dim row As New StringBuilder()
                        For i As Integer = 0 To reader.FieldCount - 1
                            If i > 0 Then row.Append(" | ")
                            row.Append(Sanitize(Convert.ToString(reader.GetValue(i), CultureInfo.InvariantCulture)))
                            ' Once a row passes 900 characters, its remaining columns are dropped.
                            ' Each row is still written, and reading stops after 30 rows.
                            If row.Length > 900 Then Exit For
                        Next
                        text.AppendLine("  " & row.ToString())
                        If rows >= 30 Then Exit While
                    End While
                End Using
            End Using
        Catch ex As Exception
            text.AppendLine(title & ": تعذر القراءة (" & ex.GetType().Name & ")")
        End Try
    End Sub

    Private Shared Function BuildSettingsText(request As ZaldaTorEnvironmentSnapshotRequest) As StringBuilder
        Dim text As New StringBuilder()
        If String.IsNullOrWhiteSpace(request.ConnectionString) Then
            text.AppendLine("لا توجد قاعدة مفتوحة عند جمع الإعدادات.")
            Return text
        End If
        text.AppendLine("إعدادات البرنامج (صف الجهاز) — الأسرار محذوفة")
        Dim removed As New List(Of String)()
        Dim count = 0
        Try
            Using sql As New SqlConnection(request.ConnectionString)
                sql.Open()
                ' Returns a one-column sentinel result when the settings table is missing. The
                ' reader below tells the two cases apart by the first column's name.
                Using command As New SqlCommand("IF OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL SELECT 1 AS MissingSettingsTable; ELSE EXEC sys.sp_executesql N'SELECT TOP(1) * FROM dbo.TblProgSetting;';", sql) With {.CommandTimeout = SqlTimeoutSeconds}
                    Using reader = command.ExecuteReader()
                        ' Read must run before the name check. An empty settings table returns
                        ' here with a "no settings row" line.
                        If Not reader.Read() Then
                            text.AppendLine("  (لا صف إعدادات)")
                            Return text
                        End If
                        If String.Equals(reader.GetName(0), "MissingSettingsTable", StringComparison.Ordinal) Then
                            text.AppendLine("  (لا جدول إعدادات)")
                            Return text
                        End If
                        For i As Integer = 0 To reader.FieldCount - 1
                            Dim fieldName = reader.GetName(i)
                            ' Secret-looking columns are listed by name only, and their values are
                            ' never read.
                            If SecretColumnPattern.IsMatch(fieldName) Then
                                removed.Add(fieldName)
                                Continue For
                            End If
                            ' NULL and blank values are skipped and do not count toward the
                            ' 400-setting limit.
                            If reader.IsDBNull(i) Then Continue For
                            Dim value = Convert.ToString(reader.GetValue(i), CultureInfo.InvariantCulture).Trim()
                            If value.Length = 0 Then Continue For
                            text.AppendLine("  " & Sanitize(fieldName) & " = " & Sanitize(value))
                            count += 1
                            If count >= 400 Then
                                text.AppendLine("  (اكتمل العرض عند 400 إعداد)")
                                Exit For
                            End If
                        Next
                    End Using
                End Using
            End Using
        Catch ex As Exception
            text.AppendLine("تعذر قراءة الإعدادات (" & ex.GetType().Name & ")")
        End Try
        ' Runs after the Try, so columns removed before a mid-read failure are still listed.
        If removed.Count > 0 Then
            text.AppendLine("أعمدة محذوفة لأنها أسرار: " & String.Join("، ", removed.ToArray()))
        End If
        Return text
    End Function

    Private Shared Function BuildRecentDiagnosticsText() As StringBuilder
        Dim text As New StringBuilder()
        text.AppendLine("آخر التشخيصات المسجلة محليًا")
        Try
            ' Reads the newest RecentDiagnosticsCount .txt files, by last write time, from the
            ' per-user local application data Logs\Diagnostics folder.
            Dim diagnosticsFolder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "Logs", "Diagnostics")
            If Not IO.Directory.Exists(diagnosticsFolder) Then
                text.AppendLine("لا مجلد تشخيصات بعد.")
                Return text
            End If
            Dim files = New IO.DirectoryInfo(diagnosticsFolder).GetFiles("*.txt") _
                .OrderByDescending(Function(file) file.LastWriteTimeUtc) _
                .Take(RecentDiagnosticsCount) _
                .ToList()
            If files.Count = 0 Then
                text.AppendLine("لا تشخيصات بعد.")
                Return text
            End If
            For Each file In files
                text.AppendLine()
                AppendFileTail(text, file.Name, file.FullName)
            Next
        Catch ex As Exception
            text.AppendLine("تعذر جمع التشخيصات (" & ex.GetType().Name & ")")
        End Try
        Return text
    End Function

    Private Shared Function BuildStartupErrorsText() As StringBuilder
        Dim text As New StringBuilder()
        AppendFileTail(text, "أخطاء بدء التشغيل (آخر الأسطر)", IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "Logs", "startup-errors.log"))
        Return text
    End Function

    Private Shared Function BuildPerformanceLogText() As StringBuilder
        Dim text As New StringBuilder()
        ' A null or empty path from the export is reported as "no performance log yet" rather than
        ' as a missing file.
        Dim performanceLogPath = SilaWorkspacePerformanceTrace.ExportForSupport()
        If String.IsNullOrEmpty(performanceLogPath) Then
            text.AppendLine("لا سجل أداء بعد.")
        Else
            AppendFileTail(text, "سجل الأداء الأخير (آخر الأسطر)", performanceLogPath)
        End If
        Return text
    End Function

    Private Shared Function BuildServiceLogText() As StringBuilder
        Dim text As New StringBuilder()
        text.AppendLine("سجل خدمة سيلا (آخر الأسطر)")
        Try
            Dim serviceLogFolder = VelratoServicePaths.LogFolder
            If Not IO.Directory.Exists(serviceLogFolder) Then
                text.AppendLine("الخدمة غير مثبتة على هذا الجهاز.")
                Return text
            End If
            ' Only the two most recently written service .log files are included, each tailed to
            ' TailLinesPerFile lines.
            Dim files = New IO.DirectoryInfo(serviceLogFolder).GetFiles("*.log") _
                .OrderByDescending(Function(file) file.LastWriteTimeUtc) _
                .Take(2) _
                .ToList()
            If files.Count = 0 Then
                text.AppendLine("لا سجلات خدمة بعد.")
                Return text
            End If
            For Each file In files
                text.AppendLine()
                AppendFileTail(text, file.Name, file.FullName)
            Next
        Catch ex As Exception
            text.AppendLine("تعذر قراءة سجل الخدمة (" & ex.GetType().Name & ")")
        End Try
        Return text
    End Function
End Class
