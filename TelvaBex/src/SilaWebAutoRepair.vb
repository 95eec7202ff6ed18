' Runs a self-repair sequence against SQL Server for a company connection and reports each step.
' RunAutoRepair probes the connection, switches a Windows-only server to mixed authentication
' (with confirmation, a service restart and a wait), then grants the SYSTEM account db_owner on
' each database that ListDatabases returns. Where the current session is refused, it repeats the
' grant through an elevated PowerShell process. Work that needs machine rights goes through
' SilaWebLocalServer, which throws SilaWebUacDeclinedException when administrator consent is
' refused. Each helper reports failure as Arabic text or Nothing rather than throwing, and an
' empty string means success.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

''' <summary>
''' طبقة الإصلاح الذاتي لسيلا ويب: خطوات لإصلاح اتصال قاعدة البيانات
''' وصلاحياتها. ما يلزمه صلاحية الجهاز (الخدمات) يمر عبر SilaWebLocalServer
''' فيطلب إذن المسؤول. مستقلة عن الواجهة: يمرر المستدعي إليها دالة تأكيد
''' وإشعار تقدّم، ويتسلم تقرير الخطوات.
''' </summary>
Public NotInheritable Class SilaWebAutoRepair
    Public Const SystemAccount As String = "NT AUTHORITY\SYSTEM"
    ''' <summary>
    ''' Caps how many names are read from dbo.COMPANY in ListDatabases, and also serves as the
    ''' 60-second command timeout in EnsureDatabaseAccess.
    ''' </summary>
    Private Const MaxDatabases As Integer = 60
    ''' <summary>
    ''' Used by RunAutoRepair as the polling window after a restart; with 3-second pauses this is at
    ''' most about 40 connection attempts when each attempt fails quickly.
    ''' </summary>
    Private Const RestartWaitSeconds As Integer = 120

    ''' <summary>
    ''' ينشئ دخولاً ومستخدماً لحساب النظام (NT AUTHORITY\SYSTEM) إن لم
    ''' يوجدا، ويضيفه إلى db_owner على قاعدة الشركة المتصلة.
    ''' </summary>
    Public Const SystemAccessSql As String =
        "DECLARE @login sysname = N'NT AUTHORITY\SYSTEM', @sql nvarchar(max) = N''; " &
        "IF SUSER_ID(@login) IS NULL SET @sql = @sql + N'CREATE LOGIN ' + QUOTENAME(@login) + N' FROM WINDOWS; '; " &
        "IF DATABASE_PRINCIPAL_ID(@login) IS NULL SET @sql = @sql + N'CREATE USER ' + QUOTENAME(@login) + N' FOR LOGIN ' + QUOTENAME(@login) + N'; '; " &
        "IF NOT EXISTS (SELECT 1 FROM sys.database_role_members m " &
        " JOIN sys.database_principals r ON r.principal_id = m.role_principal_id " &
        " JOIN sys.database_principals u ON u.principal_id = m.member_principal_id " &
        " WHERE r.name = N'db_owner' AND u.name = @login) " &
        " SET @sql = @sql + N'ALTER ROLE [db_owner] ADD MEMBER ' + QUOTENAME(@login) + N'; '; " &
        "IF @sql <> N'' EXEC sys.sp_executesql @sql;"

    ''' <summary>تجعل الخادم يقبل تسجيل الدخول بهوية ويندوز وكلمة مرور SQL معًا (Mixed Mode).</summary>
    Public Const EnableMixedModeSql As String =
        "EXEC master.dbo.xp_instance_regwrite N'HKEY_LOCAL_MACHINE', N'Software\Microsoft\MSSQLServer\MSSQLServer', N'LoginMode', REG_DWORD, 2;"

    ''' <summary>يعيد نمط المصادقة: 1 = هوية ويندوز فقط، 0 = مختلطة (كلمة مرور SQL مقبولة).</summary>
    Public Const AuthModeSql As String =
        "SELECT CONVERT(int, SERVERPROPERTY('IsIntegratedSecurityOnly'))"

    ''' <summary>عدد الجلسات النشطة على الخادم (تُستخدم لإخبار المستخدم قبل إعادة التشغيل).</summary>
    Public Const CountSessionsSql As String =
        "SELECT COUNT(*) FROM sys.dm_exec_sessions WHERE is_user_process=1 AND session_id <> @@SPID"

    ''' <summary>اسم النسخة واسم الجهاز لتحديد خدمة SQL.</summary>
    Public Const InstanceNameSql As String =
        "SELECT CONVERT(nvarchar(128), SERVERPROPERTY('InstanceName')), CONVERT(nvarchar(128), SERVERPROPERTY('MachineName'))"

    ''' <summary>نمط تطابق اسم الخدمة—صارم لمنع أي حقن عند تمريره إلى PowerShell.</summary>
    Public Const SqlServicePattern As String = "^(MSSQLSERVER|MSSQL\$[A-Za-z0-9_]+)$"

    ''' <summary>يعيد حالة القاعدة من sys.databases (مثل ONLINE أو RESTORING) لتشخيص Login failed قبل تبديل الصلاحيات.</summary>
    Public Const DatabaseStateSql As String =
        "SELECT state_desc + N'|' + user_access_desc FROM sys.databases WHERE name = @name"

    ''' <summary>
    ''' When set, RestartSqlServer calls this instead of starting PowerShell: True maps to success
    ''' ("") and False to a failure message; the service-name pattern is still checked first.
    ''' </summary>
    Friend Shared TestRestartService As Func(Of String, Boolean)

    ''' <summary>
    ''' The private constructor and NotInheritable leave only the Shared members usable.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' يضمن أن حساب ويندوز النظام ‎(NT AUTHORITY\SYSTEM)‎ منشأ في محرك
    ''' قاعدة البيانات ومملَك db_owner على قاعدة الشركة المتصلة.
    ''' </summary>
    Public Shared Function EnsureDatabaseAccess(ByVal connectionString As String) As String
        ' An empty result means success. Errors from a malformed connection string or a failed
        ' Open, including login failures, are turned into diagnostic text here; exception types
        ' outside the filter still propagate.
        Try
            Using connection = New SqlConnection(connectionString)
                connection.Open()
                Return EnsureDatabaseAccess(connection)
            End Using
        Catch ex As Exception When TypeOf ex Is SqlException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is ArgumentException
            Return VelratoSqlDiagnostics.Describe(ex)
        End Try
    End Function

    ''' <summary>
    ''' ينشئ حساب ويندوز للنظام ويملكه db_owner على قاعدة الاتصال المفتوح.
    ''' </summary>
    Public Shared Function EnsureDatabaseAccess(ByVal connection As SqlConnection) As String
        Try
            Using command = New SqlCommand(SystemAccessSql, connection)
                ' Sixty seconds, taken from MaxDatabases.
                command.CommandTimeout = MaxDatabases
                ' The batch adds only the statements that are missing and runs nothing when login,
                ' user and role membership all exist, so repeated runs change nothing.
                command.ExecuteNonQuery()
            End Using
            Return ""
        Catch ex As SqlException
            ' Severity 14 and above (the permission-denied class) gets the "open with a database
            ' administrator account" message; lower severities fall back to the general
            ' description.
            If ex.Class >= 14 Then
                Return "الحساب الحالي لا يملك صلاحية إنشاء الحسابات على الخادم؛ افتح سيلا بحساب مدير قاعدة البيانات (" & VelratoSqlDiagnostics.DescribeNumber(ex.Number) & ")"
            End If
            Return VelratoSqlDiagnostics.Describe(ex)
        End Try
    End Function

    ''' <summary>
    ''' يفسر حالة القاعدة المسببة لـLogin failed كحادث واضح (غير موجودة، في
    ''' وضع استعادة، أو وضع مستخدم واحد) لأن تبديل صلاحية الحساب لا يصلحها.
    ''' يُعيد سلسلة فارغة عندما تبدو القاعدة متاحة للاتصال أو تعذر الفحص.
    ''' </summary>
    Public Shared Function DescribeDatabaseState(ByVal workingConnection As String, ByVal database As String) As String
        Try
            Using connection = New SqlConnection(workingConnection)
                connection.Open()
                Using command = New SqlCommand(DatabaseStateSql, connection)
                    command.CommandTimeout = 15
                    command.Parameters.AddWithValue("@name", database)
                    Dim value = command.ExecuteScalar()
                    ' ExecuteScalar yields Nothing when no row matches, which means no database
                    ' has this name on the server.
                    If value Is Nothing OrElse IsDBNull(value) Then
                        Return "قاعدة «" & database & "» غير موجودة على هذا الخادم (اسم قديم في دليل الشركات؟)."
                    End If
                    ' The query returns "state|access", for example "RESTORING|MULTI_USER" or
                    ' "ONLINE|SINGLE_USER".
                    Dim parts = Convert.ToString(value).Split("|"c)
                    Dim state As String = parts(0).Trim()
                    Dim access As String = If(parts.Length > 1, parts(1).Trim(), "")
                    ' Single-user access is checked before the state, so "ONLINE|SINGLE_USER" gets
                    ' the single-user message, and "RESTORING|MULTI_USER" falls through to the
                    ' not-available message with RESTORING.
                    If String.Equals(access, "SINGLE_USER", StringComparison.OrdinalIgnoreCase) Then
                        Return "قاعدة «" & database & "» في وضع مستخدم واحد (SINGLE_USER)؛ انتظر انتهاء عملية الإصلاح أو الاستعادة عليها."
                    End If
                    If Not String.Equals(state, "ONLINE", StringComparison.OrdinalIgnoreCase) Then
                        Return "قاعدة «" & database & "» ليست متاحة الآن (حالتها: " & state.ToUpperInvariant() & ")؛ لا يصلحها تبديل الصلاحيات."
                    End If
                    ' ONLINE and not single-user: the caller should go on to the grant.
                    Return ""
                End Using
            End Using
        Catch
            ' A failed check is reported as "no state problem", so the caller still attempts the
            ' grant rather than skipping the database.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' يتحقق إن كانت رسالة الخطأ تدل على فشل تسجيل الدخول
    ''' (4060: قاعدة لا تُفتح، 18456: فشل المصادقة، 18452: مصادقة Windows).
    ''' </summary>
    Public Shared Function IsLoginFailure(ByVal detail As String) As Boolean
        ' Matches the "خطأ SQL <number>" text that VelratoSqlDiagnostics puts into messages.
        ' detail must not be Nothing, because Contains would throw.
        Return detail.Contains("خطأ SQL 4060") OrElse
               detail.Contains("خطأ SQL 18456") OrElse
               detail.Contains("خطأ SQL 18452")
    End Function

    ''' <summary>
    ''' يمنح الصلاحية نفسها عبر PowerShell بإذن المسؤول وبهوية ويندوز،
    ''' حين ترفضها الجلسة الحالية.
    ''' </summary>
    Public Shared Function EnsureDatabaseAccessElevated(ByVal companyConnection As String, ByVal database As String) As String
        ' Only ASCII letters, digits and underscores, 1 to 128 characters, are accepted; Nothing
        ' is treated as empty and rejected. A name with a space, hyphen or Arabic letters
        ' therefore gets the rejection message.
        If Not Regex.IsMatch(If(database, ""), "^[A-Za-z0-9_]{1,128}$") Then
            Return "اسم القاعدة لا يصلح للمسار المرتفع."
        End If

        Dim connectionString As String
        Try
            ' Keeps the server from the company link but targets the given database and drops the
            ' SQL credentials. Integrated security makes the elevated process connect as its own
            ' administrator Windows identity.
            Dim builder = New SqlConnectionStringBuilder(companyConnection)
            builder.InitialCatalog = database
            builder.UserID = String.Empty
            builder.Password = String.Empty
            builder.IntegratedSecurity = True
            builder.TrustServerCertificate = True
            builder.ConnectTimeout = 15
            connectionString = builder.ConnectionString
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is ArgumentException
            ' A malformed companyConnection returns the builder's own exception message.
            Return ex.Message
        End Try

        ' Inside the PowerShell single-quoted string, single quotes are doubled. The SQL is placed
        ' in a literal here-string (@' … '@, with the closing marker at the start of its line), so
        ' it is not expanded. Exit code 0 means the grant ran, and 5 means any error in the try
        ' block.
        Dim script As String = "$ErrorActionPreference='Stop'" & vbCrLf &
            "try {" & vbCrLf &
            "  Add-Type -AssemblyName System.Data" & vbCrLf &
            "  $c = New-Object System.Data.SqlClient.SqlConnection('" & connectionString.Replace("'", "''") & "')" & vbCrLf &
            "  $c.Open()" & vbCrLf &
            "  $cmd = $c.CreateCommand()" & vbCrLf &
            "  $cmd.CommandTimeout = 60" & vbCrLf &
            "  $cmd.CommandText = @'" & vbCrLf &
            SystemAccessSql & vbCrLf &
            "'@" & vbCrLf &
            "  [void]$cmd.ExecuteNonQuery()" & vbCrLf &
            "  exit 0" & vbCrLf &
            "} catch { exit 5 }"

        ' -EncodedCommand expects Base64 of UTF-16LE text, which Encoding.Unicode produces, so the
        ' script needs no command-line quoting.
        Dim encoded As String = Convert.ToBase64String(System.Text.Encoding.Unicode.GetBytes(script))
        Try
            Using proc = SilaWebLocalServer.StartElevated(SilaWebLocalServer.ElevatedStartInfo(SilaWebLocalServer.PowerShellPath(), "-NoProfile -ExecutionPolicy Bypass -EncodedCommand " & encoded))
                ' Waits up to 90 seconds for the elevated process.
                If Not proc.WaitForExit(90000) Then Return "استغرق الأمر المرتفع أكثر من الوقت المتوقع."
                ' A nonzero code, such as 5 from the script's catch, is reported with its number.
                If proc.ExitCode <> 0 Then Return "تعذر منح الصلاحية عبر مسار المسؤول (رمز " & proc.ExitCode.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")."
            End Using
            Return ""
        Catch ex As SilaWebUacDeclinedException
            ' Here a refused consent becomes an ordinary message, so RunAutoRepair keeps going;
            ' RestartSqlServer, by contrast, rethrows it.
            Return "لم يُمنح إذن المسؤول."
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is System.ComponentModel.Win32Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>يقرأ نمط المصادقة على الخادم المتصل (1=هوية ويندوز فقط، 0=مختلطة).</summary>
    Public Shared Function ReadAuthMode(ByVal connectionString As String) As Integer?
        ' Returns Nothing if the connection cannot be opened or the query fails.
        Try
            Using connection = New SqlConnection(connectionString)
                connection.Open()
                Return ReadAuthMode(connection)
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>يقرأ نمط المصادقة على اتصال مفتوح (نفس قناة الربط المطلوب تشخيصه).</summary>
    Public Shared Function ReadAuthMode(ByVal connection As SqlConnection) As Integer?
        Try
            Using command = New SqlCommand(AuthModeSql, connection)
                command.CommandTimeout = 15
                Dim value = command.ExecuteScalar()
                ' SERVERPROPERTY('IsIntegratedSecurityOnly') gives 1 for Windows-only and 0 for
                ' mixed; NULL becomes Nothing.
                If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
                Return Convert.ToInt32(value)
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>عدد الجلسات النشطة على الخادم (لعرضه قبل إعادة التشغيل). يُعيد Nothing إن تعذر العد.</summary>
    Public Shared Function CountUserSessions(ByVal connectionString As String) As Integer?
        Try
            Using connection = New SqlConnection(connectionString)
                connection.Open()
                Using command = New SqlCommand(CountSessionsSql, connection)
                    command.CommandTimeout = 15
                    ' The count excludes the session running the query itself.
                    Return Convert.ToInt32(command.ExecuteScalar())
                End Using
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' يُبدّل الخادم من هوية ويندوز فقط إلى تقبّل كلمة مرور SQL مع ويندوز
    ''' (Mixed Mode). يتطلب صلاحية sysadmin، ولا يسري إلا بعد إعادة تشغيل الخدمة.
    ''' </summary>
    Public Shared Function TryEnableMixedMode(ByVal connectionString As String) As String
        Try
            Using connection = New SqlConnection(connectionString)
                connection.Open()
                ' Writes LoginMode = 2 (mixed) to the instance's registry key through
                ' xp_instance_regwrite. The server keeps its old mode until the service restarts.
                Using command = New SqlCommand(EnableMixedModeSql, connection) With {.CommandTimeout = 15}
                    command.ExecuteNonQuery()
                End Using
                Return ""
            End Using
        Catch ex As SqlException
            ' Any SqlException is reported as a missing sysadmin right, together with its error
            ' number.
            Return "يتطلب التبديل حساب مدير قاعدة بيانات (sysadmin) على الخادم (" & VelratoSqlDiagnostics.DescribeNumber(ex.Number) & ")"
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is ArgumentException
            Return VelratoSqlDiagnostics.Describe(ex)
        End Try
    End Function

    ''' <summary>
    ''' اسم خدمة SQL Server المضيفة للربط إن كان الخادم على هذا الجهاز،
    ''' أو سلسلة فارغة عندما لا يستطيع سيلا ويب تشغيل الخدمة
    ''' (خادم على جهاز آخر، اسم نسخة غير صالح، أو تعذر القراءة).
    ''' </summary>
    Public Shared Function SqlServerServiceName(ByVal connectionString As String) As String
        Try
            Using connection = New SqlConnection(connectionString)
                connection.Open()
                Using command = New SqlCommand(InstanceNameSql, connection)
                    command.CommandTimeout = 15
                    Using reader = command.ExecuteReader()
                        If Not reader.Read() Then Return ""
                        ' A NULL InstanceName means the default instance.
                        Dim instance As String = If(reader.IsDBNull(0), "", Convert.ToString(reader.GetValue(0)).Trim())
                        Dim machine As String = If(reader.IsDBNull(1), "", Convert.ToString(reader.GetValue(1)).Trim())
                        Dim host As String = Environment.MachineName.Trim()
                        ' The server's machine name must equal this machine's name, ignoring case.
                        ' A remote server returns "", because only a local service can be
                        ' restarted.
                        If machine.Length = 0 OrElse Not String.Equals(machine, host, StringComparison.OrdinalIgnoreCase) Then Return ""
                        ' A default instance maps to "MSSQLSERVER". A named instance "SQLEXPRESS"
                        ' maps to "MSSQL$SQLEXPRESS", and an instance such as "MY-SQL" fails the
                        ' pattern (hyphen) and gives "".
                        If instance.Length = 0 Then Return "MSSQLSERVER"
                        Dim name = "MSSQL$" & instance
                        If Regex.IsMatch(name, SqlServicePattern) Then Return name
                        Return ""
                    End Using
                End Using
            End Using
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>يعيد تشغيل خدمة SQL المحددة بإذن المسؤول. يُقبل اسم الخدمة فقط إن طابق النمط الصارم.</summary>
    Public Shared Function RestartSqlServer(ByVal serviceName As String) As String
        ' The pattern check must come before the name is put into the PowerShell command, because
        ' the name sits there inside single quotes.
        If Not Regex.IsMatch(serviceName, SqlServicePattern) Then Return "اسم خدمة SQL غير صالح."
        If TestRestartService IsNot Nothing Then Return If(TestRestartService(serviceName), "", "تعذرت إعادة تشغيل خدمة SQL (اختبار).")

        Try
            ' The script exits with 0 on success and 1 on any error from Restart-Service.
            Dim arguments = "-NoProfile -ExecutionPolicy Bypass -Command """ & "try { Restart-Service -Name '" & serviceName & "' -Force -ErrorAction Stop; exit 0 } catch { exit 1 }"""
            Using proc = SilaWebLocalServer.StartElevated(
                SilaWebLocalServer.ElevatedStartInfo(SilaWebLocalServer.PowerShellPath(), arguments))
                ' Waits up to 180 seconds for the stop and start.
                If Not proc.WaitForExit(180000) Then Return "استغرق إيقاف SQL Server أكثر من الوقت المتوقع."
                If proc.ExitCode <> 0 Then Return "تعذرت إعادة تشغيل خدمة SQL («" & serviceName & "»)؛ أعد تشغيلها يدويًا من خدمات ويندوز."
            End Using
            Return ""
        Catch ex As SilaWebUacDeclinedException
            ' Rethrown so that RunAutoRepair's own catch ends the run with its "consent refused"
            ' summary.
            Throw
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is System.ComponentModel.Win32Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>يُجرب الاتصال حتى يصبح الخادم متاحاً أو تنقضي المهلة بالثواني.</summary>
    Public Shared Function WaitForServer(ByVal connectionString As String, ByVal seconds As Integer) As Boolean
        ' The deadline bounds only when a new attempt may begin; a single Open can still run past
        ' it by up to its own connect timeout.
        Dim deadline = DateTime.UtcNow.AddSeconds(seconds)
        Do While DateTime.UtcNow < deadline
            Try
                Using connection = New SqlConnection(connectionString)
                    connection.Open()
                End Using
                Return True
            Catch
                ' A 3-second pause between attempts; with 120 seconds that is at most about 40
                ' tries.
                Threading.Thread.Sleep(3000)
            End Try
        Loop
        Return False
    End Function

    ''' <summary>
    ''' يُجرب الإصلاح الذاتي الكامل: يفحص اتصال الشركة، ويتحقق إن كان الخادم
    ''' يسمح بتسجيل الدخول بكلمة مرور (وضع مختلط)، وإن لزم يطلب موافقة
    ''' (confirmRestart) ليفعّل ذلك ويُعيد تشغيل الخادم، ثم يصلح صلاحيات
    ''' القواعد ويجدد حساب الربط. يُبلّغ خطواته عبر progress.
    ''' </summary>
    Public Shared Function RunAutoRepair(ByVal companyConnection As String,
                                          ByVal registryConnection As String,
                                          ByVal companyName As String,
                                          ByVal confirmRestart As Func(Of Integer, Boolean),
                                          ByVal progress As Action(Of String),
                                          Optional ByVal allowElevation As Boolean = True) As VelratoWebRepairReport
        ' publish sends report.SummaryLine() after each step, so progress shows the whole report
        ' so far rather than the single step.
        Dim report = New VelratoWebRepairReport()
        Dim publish = Sub()
                          If progress IsNot Nothing Then progress(report.SummaryLine())
                      End Sub
        Try
            If progress IsNot Nothing Then progress("يفحص سيلا اتصال قاعدة البيانات…")
            ' The first probe result is kept so the final recheck runs only if the connection was
            ' failing at the start.
            Dim probeResult = ProbeCompany(companyConnection)
            report.AddStep("فحص اتصال قاعدة البيانات",
                           If(probeResult = "", "done", "failed"),
                           If(probeResult = "", "الاتصال يعمل", probeResult))
            publish()

            ' Server-level work uses the registry link when it is non-empty and opens, otherwise
            ' the company link. registryConnection must not be Nothing, because .Length would
            ' throw.
            Dim working As String = If(registryConnection.Length > 0 AndAlso Probe(registryConnection),
                                       registryConnection, companyConnection)
            Dim authMode = ReadAuthMode(working)
            ' The mixed-mode branch runs only when the mode is known to be 1; 0 or an unreadable
            ' mode skips it.
            If authMode.HasValue AndAlso authMode.Value = 1 Then
                Dim sessions = CountUserSessions(working)
                ' confirmRestart receives the session count, or 0 if the count failed; a Nothing
                ' callback means proceed without asking.
                If confirmRestart Is Nothing OrElse confirmRestart(If(sessions, 0)) Then
                    Dim modeError = TryEnableMixedMode(working)
                    If modeError <> "" Then
                        report.AddStep("تفعيل الدخول بكلمة مرور في SQL Server", "failed", modeError)
                    Else
                        Dim serviceName = SqlServerServiceName(working)
                        ' A remote server records a failed restart step with the "restart it on
                        ' the other machine" text and does not call RestartSqlServer.
                        Dim restartError As String =
                            If(serviceName = "", "الخادم على جهاز آخر؛ أعد تشغيل خدمة SQL عليه ليكتمل التبديل.",
                               RestartSqlServer(serviceName))
                        If restartError <> "" Then
                            report.AddStep("إعادة تشغيل SQL Server", "failed", restartError)
                        ElseIf WaitForServer(working, RestartWaitSeconds) Then
                            report.AddStep("تفعيل الدخول بكلمة مرور في SQL Server", "done", "بُدّل ثم أُعيد تشغيل الخادم وعاد يعمل.")
                        Else
                            report.AddStep("إعادة تشغيل SQL Server", "failed",
                                           "لم يستجب الخادم بعد إعادة التشغيل؛ انتظر قليلًا ثم اضغط «تحديث».")
                        End If
                    End If
                Else
                    report.AddStep("تفعيل الدخول بكلمة مرور في SQL Server", "skipped",
                                   "لم يُوافق المستخدم على إعادة تشغيل الخادم؛ سيلا ويب يحتاجها ليعمل.")
                End If
                publish()
            End If

            If progress IsNot Nothing Then progress("يصلح صلاحية «خدمات سيلا» على قواعد البيانات…")
            Dim accessFaults = False
            For Each database In ListDatabases(companyConnection, registryConnection)
                ' The state is checked over the company link, opened on master, for every database, because a
                ' missing, restoring or single-user database cannot be fixed by granting
                ' access.
                Dim stateDetail = DescribeDatabaseState(CompanyConnectionString(companyConnection, "master"), database)
                ' Databases that are missing, not ONLINE or single-user are recorded as failed and
                ' skip the grant.
                If stateDetail.Length > 0 Then
                    accessFaults = True
                    report.AddStep("صلاحية خدمات سيلا على «" & database & "»", "failed", stateDetail)
                    publish()
                    Continue For
                End If
                Dim accessError = EnsureDatabaseAccess(CompanyConnectionString(companyConnection, database))
                If accessError <> "" Then
                    ' Elevation is tried only when allowed and when the error text carries a
                    ' login-failure number (4060, 18456 or 18452); other errors are recorded as
                    ' they are.
                    If allowElevation AndAlso IsLoginFailure(accessError) Then
                        Dim elevatedError = EnsureDatabaseAccessElevated(companyConnection, database)
                        If elevatedError = "" Then
                            report.AddStep("صلاحية خدمات سيلا على «" & database & "»", "done",
                                           "رُفضت من الجلسة الحالية فمُنحت بإذن مسؤول مرتفع.")
                            publish()
                            Continue For
                        End If
                        ' When the elevated path also fails, both reasons are kept in one detail.
                        accessError &= "؛ ومسار المسؤول: " & elevatedError
                    End If
                    accessFaults = True
                    report.AddStep("صلاحية خدمات سيلا على «" & database & "»", "failed", accessError)
                    publish()
                End If
            Next
            ' The overall access step is added only when every database succeeded; otherwise the
            ' per-database failed steps stand in for it.
            If Not accessFaults Then
                report.AddStep("صلاحية «خدمات سيلا» على قواعد البيانات", "done",
                               "صلاحيات الدخول سليمة أو صُلحت لكل قواعد الشركات.")
            End If
            publish()

            ' Relinking runs only when allowed and when the local server's health reports a
            ' database login failure.
            Dim health = SilaWebLocalServer.ReadHealth()
            If allowElevation AndAlso health IsNot Nothing AndAlso health.DbLoginFailed Then
                ' The step is added as "done" first and then revised in place according to the
                ' outcome.
                Dim relinkStep = report.AddStep("تجديد حساب ربط سيلا ويب في قاعدة البيانات", "done", health.ReasonText())
                Dim relink = SilaWebLocalServer.ProvisionCompany(companyConnection, companyName)
                If relink.Ok Then
                    ' Health is read again after provisioning to confirm that the server can now
                    ' log in.
                    Dim revised = SilaWebLocalServer.ReadHealth()
                    If revised IsNot Nothing AndAlso revised.DbLoginFailed Then
                        relinkStep.State = "failed"
                        relinkStep.Detail = "أُعيد الربط لكن الخادم ما زال يرفض الدخول: " & revised.ReasonText()
                    Else
                        relinkStep.Detail = "أُعيد إنشاء الحساب بكلمة مرور جديدة وعاد الخادم يدخل القاعدة."
                    End If
                Else
                    relinkStep.State = "failed"
                    relinkStep.Detail = relink.Message
                End If
                publish()
            End If

            ' Runs only when the first probe failed; a passing first probe adds no recheck step.
            If probeResult <> "" Then
                Dim recheck = ProbeCompany(companyConnection)
                If recheck = "" Then
                    report.AddStep("إعادة فحص اتصال قاعدة البيانات", "done", "عاد الاتصال يعمل بعد الإصلاح.")
                Else
                    report.AddStep("إعادة فحص اتصال قاعدة البيانات", "failed", recheck)
                End If
                publish()
            End If

            ' Only "failed" steps clear Ok, so a declined restart (recorded as "skipped") still
            ' yields Ok = True.
            report.Ok = Not report.Steps.Any(Function(s) s.State = "failed")
            report.Summary = If(report.Ok, "انتهى الإصلاح بلا أخطاء.", "اكتمل ما أمكن؛ راجع الخطوات التي تعذّرت.")
        Catch ex As SilaWebUacDeclinedException
            ' Reached when RestartSqlServer rethrows the declined consent. Steps already recorded
            ' stay in the report, and the database grants and the relink after that point do not
            ' run in this call.
            report.Ok = False
            report.Summary = "لم يُمنح إذن المسؤول لإعادة تشغيل SQL Server؛ ما عداه نُفذ."
            report.Steps.Add(New VelratoWebRepairStep() With {.Caption = "إعادة تشغيل SQL Server", .State = "skipped", .Detail = "رُفض إذن المسؤول."})
        Catch ex As Exception When TypeOf ex Is SqlException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is ArgumentException
            ' Other handled exceptions, such as an ArgumentException from CompanyConnectionString
            ' on a malformed link, end the run with Ok = False and no further steps.
            report.Ok = False
            report.Summary = "توقف الإصلاح: " & VelratoSqlDiagnostics.Describe(ex)
        End Try
        Return report
    End Function

    ''' <summary>
    ''' Used only to choose the working link: any failure to open, including a malformed string,
    ''' yields False.
    ''' </summary>
    Private Shared Function Probe(ByVal connectionString As String) As Boolean
        Try
            Using connection = New SqlConnection(connectionString)
                connection.Open()
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>يفحص اتصال قاعدة الشركة الفعلي ويُعيد خطأً عربيًا إن تعذر.</summary>
    Private Shared Function ProbeCompany(ByVal connectionString As String) As String
        ' Catches every exception and returns its description; "" means the connection opened.
        Try
            Using connection = New SqlConnection(connectionString)
                connection.Open()
            End Using
            Return ""
        Catch ex As Exception
            Return VelratoSqlDiagnostics.Describe(ex)
        End Try
    End Function

    ''' <summary>قاعدة الشركة وقاعدة الدليل وقواعد الشركات المسجلة فيه، لفحص صلاحيتها.</summary>
    Private Shared Function ListDatabases(ByVal companyConnection As String, ByVal registryConnection As String) As List(Of String)
        ' Order is the company database, then the registry database, then up to MaxDatabases names
        ' from dbo.COMPANY, with duplicates removed ignoring case. Example: company "AccA",
        ' registry "Registry", rows "acca" and "Shop" give [AccA, Registry, Shop].
        Dim result = New List(Of String)()
        Dim current As String = ""
        ' A malformed company string leaves current empty, so the company database is simply left
        ' out.
        Try
            Dim builder = New SqlConnectionStringBuilder(companyConnection)
            current = builder.InitialCatalog
        Catch
        End Try
        If current.Length > 0 Then result.Add(current)

        ' Errors here are swallowed, so the list may come back partial or empty rather than
        ' throwing.
        If registryConnection.Length > 0 Then
            Try
                Dim regDb = New SqlConnectionStringBuilder(registryConnection).InitialCatalog
                If regDb.Length > 0 AndAlso Not result.Contains(regDb, StringComparer.OrdinalIgnoreCase) Then result.Add(regDb)
            Catch
            End Try

            Try
                Using connection = New SqlConnection(registryConnection)
                    connection.Open()
                    ' The OBJECT_ID guard yields no result set when dbo.COMPANY is absent, so the
                    ' loop reads nothing.
                    Using command = New SqlCommand("IF OBJECT_ID(N'dbo.COMPANY',N'U') IS NOT NULL SELECT TOP(" & MaxDatabases.ToString(System.Globalization.CultureInfo.InvariantCulture) & ") databasename FROM dbo.COMPANY WHERE ISNULL(databasename,N'')<>N''", connection)
                        Using reader = command.ExecuteReader()
                            Do While reader.Read()
                                Dim name = Convert.ToString(reader.GetValue(0)).Trim()
                                If name.Length > 0 AndAlso Not result.Contains(name, StringComparer.OrdinalIgnoreCase) Then result.Add(name)
                            Loop
                        End Using
                    End Using
                End Using
            Catch
            End Try
        End If

        Return result
    End Function

    ''' <summary>يبني سلسلة اتصال لقاعدة الشركة.</summary>
    Private Shared Function CompanyConnectionString(ByVal companyConnection As String, ByVal database As String) As String
        ' Throws ArgumentException for a malformed string, which RunAutoRepair's catch handles.
        Dim builder = New SqlConnectionStringBuilder(companyConnection)
        ' When the catalog already matches (ignoring case), the original string is returned
        ' untouched rather than re-serialised by the builder.
        If String.Equals(builder.InitialCatalog, database, StringComparison.OrdinalIgnoreCase) Then Return companyConnection
        builder.InitialCatalog = database
        Return builder.ConnectionString
    End Function
End Class
