' Decides whether this machine's SQL Server engine can act as the branch server, and prepares it
' when it can. ReadFacts gathers engine, network, disk and firewall facts over one connection to
' master, and the probe supplies the firewall fact. Evaluate turns those facts into a list of
' keyed checks, a summary, the data source for PCs_Config.json and a CanPrepare flag. Prepare
' writes one batch script from BuildPrepareScript to a temporary folder and runs it elevated
' through an ISilaBranchElevatedRunner. The script's exit code is then mapped to a message by
' PrepareFailureText.
Imports System.IO
Imports System.ComponentModel
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports System.Data.SqlClient

''' <summary> خوادم الفرع - فحص جهاز المحل وتجهيزه ليكون خادم الفرع </summary>
Partial Public NotInheritable Class VelratoBranchServerMachine

    ''' <summary> اسم نسخة SQL Express التي نجهّزها لخادم الفرع </summary>
    Public Const DefaultInstanceName As String = "SILABRANCH"

    ''' <summary> منفذ TCP الثابت لخادم الفرع </summary>
    Public Const DefaultTcpPort As Integer = 14330

    ''' <summary>
    ''' The add, show and delete firewall commands all use this one name, so ReadFacts can find the
    ''' rule that Prepare creates.
    ''' </summary>
    Public Const FirewallRuleName As String = "Velrato Branch Server (SQL)"

    ''' <summary> حد قاعدة البيانات في SQL Server Express (10 غيغابايت) </summary>
    Public Const ExpressLimitBytes As Long = 10737418240L

    ''' <summary> لا نُتيح خادمًا على إصدار SQL Server أقدم من 2016 </summary>
    Public Const MinimumMajorVersion As Integer = 13

    ''' <summary> نقطة الوصول إلى الجهاز - قابلة للإحلال في الاختبارات </summary>
    Public Shared Property Probe As ISilaBranchMachineProbe = New RealProbe()

    ''' <summary>
    ''' All members are Shared, and the private constructor stops the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "تفسير الحالة (خالص)"

    ''' <summary> عام SQL Server للمستخدم المحلي </summary>
    Public Shared Function SqlYear(major As Integer) As String
        ' Maps a major version to its release year, so 13 becomes "2016". An unknown major such as
        ' 18 falls back to its own digits, "18".
        Select Case major
            Case 11 : Return "2012"
            Case 12 : Return "2014"
            Case 13 : Return "2016"
            Case 14 : Return "2017"
            Case 15 : Return "2019"
            Case 16 : Return "2022"
            Case 17 : Return "2025"
            Case Else : Return major.ToString(CultureInfo.InvariantCulture)
        End Select
    End Function

    ''' <summary> اسم خدمة المحرك: MSSQL$NAME للنسخ غير الافتراضية، وMSSQLSERVER للافتراضية </summary>
    Public Shared Function ServiceName(instanceName As String) As String
        ' A blank name and "MSSQLSERVER" in any letter case both give the default service. Any
        ' other name is trimmed and prefixed, so "SILABRANCH" gives "MSSQL$SILABRANCH".
        If String.IsNullOrWhiteSpace(instanceName) _
            OrElse String.Equals(instanceName, "MSSQLSERVER", StringComparison.OrdinalIgnoreCase) Then
            Return "MSSQLSERVER"
        End If
        Return "MSSQL$" + instanceName.Trim()
    End Function

    ''' <summary>
    ''' عنوان الاتصال كما يُكتب في ملف PCs_Config.json.
    ''' المنفذ الثابت يُكتب بعد اسم الجهاز، والنسخة الافتراضية تُكتب باسم الجهاز فقط
    ''' </summary>
    Public Shared Function DataSourceForPcs(machineName As String, instanceName As String, port As String) As String
        ' Worked cases for machine SHOP1 and instance SILABRANCH: port "14330" gives
        ' "SHOP1,14330", port "1433" gives "SHOP1", and an empty port gives "SHOP1\SILABRANCH". A
        ' null machine becomes an empty name rather than throwing.
        Dim machine = (If(machineName, String.Empty)).Trim()
        Dim portValue = (If(port, String.Empty)).Trim()

        ' منفذ ثابت غير الافتراضي: يُكتب بعد اسم الجهاز
        If portValue <> String.Empty AndAlso portValue <> "1433" Then
            Return machine + "," + portValue
        End If

        ' Port 1433 is the default port, so the machine name alone is enough and the instance name
        ' is dropped.
        If portValue = "1433" Then Return machine

        ' منفذ غير معروف: يُكتب اسم النسخة إن لم تكن الافتراضية
        If String.IsNullOrWhiteSpace(instanceName) _
            OrElse String.Equals(instanceName, "MSSQLSERVER", StringComparison.OrdinalIgnoreCase) Then
            Return machine
        End If
        Return machine + "\" + instanceName.Trim()
    End Function

#End Region

#Region "إحصاء الحالة"

    ''' <summary> يقرأ حالة الجهاز من SQL Server. لا يرمي: تعذر الاتصال يعني Connected=False </summary>
    Public Shared Function ReadFacts(serverConnectionString As String) As VelratoBranchMachineFacts
        ' Every field keeps its default until the step that sets it succeeds. Any failure reached
        ' before the outer Catch still returns this object, now marked not connected.
        Dim f As New VelratoBranchMachineFacts()
        Try
            ' The connection goes to master with pooling off and an 8 second connect timeout, so
            ' an unreachable engine fails quickly and each check opens a fresh connection.
            Dim csb = New SqlConnectionStringBuilder(serverConnectionString) With {
                .InitialCatalog = "master", .Pooling = False, .ConnectTimeout = 8}
            Using cn As New SqlConnection(csb.ConnectionString)
                cn.Open()
                Using cmd As New SqlCommand(
                    "SELECT " +
                    "CONVERT(nvarchar(128),SERVERPROPERTY('ComputerNamePhysicalNetBIOS'))," +
                    "ISNULL(CONVERT(nvarchar(128),SERVERPROPERTY('InstanceName')),N'MSSQLSERVER')," +
                    "CONVERT(nvarchar(128),SERVERPROPERTY('Edition'))," +
                    "CONVERT(nvarchar(60),SERVERPROPERTY('ProductVersion'))," +
                    "CONVERT(int,SERVERPROPERTY('EngineEdition'))," +
                    "CONVERT(int,SERVERPROPERTY('IsIntegratedSecurityOnly'))," +
                    "CONVERT(int,ISNULL(IS_SRVROLEMEMBER('sysadmin'),0));", cn)
                    cmd.CommandTimeout = 30
                    Using r = cmd.ExecuteReader()
                        ' The SELECT has no FROM clause, so it always returns exactly one row.
                        ' ISNULL supplies the default instance name when InstanceName is null.
                        r.Read()
                        f.MachineName = r.GetString(0)
                        f.InstanceName = r.GetString(1)
                        f.Edition = r.GetString(2)
                        f.ProductVersion = r.GetString(3)
                        f.EngineEdition = r.GetInt32(4)
                        f.WindowsSignInOnly = r.GetInt32(5) = 1
                        f.IsSysAdmin = r.GetInt32(6) = 1
                    End Using
                End Using
                ' Takes the text before the first dot, so "16.0.1000.6" gives 16. If parsing
                ' fails, major stays 0, which then fails the minimum version check in Evaluate.
                Dim major As Integer
                Integer.TryParse(f.ProductVersion.Split("."c)(0),
                    NumberStyles.None, CultureInfo.InvariantCulture, major)
                f.MajorVersion = major
                f.Connected = True
                ' The engine counts as local only when its physical NetBIOS name equals this
                ' process's machine name. Only local engines get the firewall check and can be
                ' prepared.
                f.IsLocal = String.Equals(f.MachineName, Environment.MachineName, StringComparison.OrdinalIgnoreCase)

                ' اتصال الشبكة والمنفذ من سجل المحرك
                Try
                    Using cmdTcp As New SqlCommand(
                        "SELECT " +
                        "(SELECT TOP(1) CONVERT(nvarchar(20),value_data) FROM sys.dm_server_registry " +
                        "WHERE registry_key LIKE N'%SuperSocketNetLib\Tcp' AND value_name=N'Enabled')," +
                        "(SELECT TOP(1) CONVERT(nvarchar(20),value_data) FROM sys.dm_server_registry " +
                        "WHERE registry_key LIKE N'%SuperSocketNetLib\Tcp\IPAll' AND value_name=N'TcpPort');", cn)
                        Using rt = cmdTcp.ExecuteReader()
                            rt.Read()
                            ' TCP counts as enabled only when the registry value, with non-digits
                            ' removed, is exactly "1". A null value leaves TCP disabled and the
                            ' port empty.
                            f.TcpEnabled = Not rt.IsDBNull(0) AndAlso DigitsOnly(rt.GetString(0)) = "1"
                            f.TcpPort = If(rt.IsDBNull(1), String.Empty, DigitsOnly(rt.GetString(1)))
                        End Using
                    End Using
                Catch ex As SqlException
                    ' بلا صلاحية قراءة السجل: يبقى اتصال الشبكة غير معروف
                End Try

                ' Evaluate treats a negative value here as unreadable and does not fail the disk
                ' check for it.
                f.FreeMegabytes = SilaBranchSeedService.FreeDataMegabytes(cn)
            End Using

            ' The firewall rule is probed only for a local engine, because the probe inspects this
            ' machine. A probe exception leaves FirewallRule as it was.
            If f.IsLocal Then
                Try
                    f.FirewallRule = Probe.FirewallRuleExists(FirewallRuleName)
                Catch
                End Try
            End If
        Catch ex As Exception
            ' Any failure, including a bad connection string or no row, ends here. Evaluate then
            ' reports only the missing engine.
            f.Connected = False
        End Try
        Return f
    End Function

    Private Shared Function DigitsOnly(value As String) As String
        ' Keeps only ASCII digits, so " 14330 " becomes "14330" and null becomes an empty string.
        Return New String((If(value, String.Empty)).Where(Function(ch) ch >= "0"c AndAlso ch <= "9"c).ToArray())
    End Function

    ''' <summary> يفحص الجهاز ويعيد تقرير جاهزيته ليكون خادم الفرع </summary>
    Public Shared Function Check(serverConnectionString As String,
                                 Optional backup As SilaBranchBackupInfo = Nothing,
                                 Optional backupFileBytes As Long = 0) As VelratoBranchMachineReport
        ' With no backup, the backup major and restored size are 0. That skips the version check
        ' and makes the disk need 0, which passes.
        Return Evaluate(ReadFacts(serverConnectionString),
            If(backup Is Nothing, 0, backup.SqlMajor),
            backupFileBytes,
            If(backup Is Nothing, 0L, backup.RestoredBytes))
    End Function

    Private Shared Sub Add(report As VelratoBranchMachineReport, key As String, caption As String,
                           ok As Boolean, detail As String)
        report.Items.Add(New VelratoBranchMachineItem() With {
            .Key = key, .Caption = caption, .Ok = ok, .Detail = detail})
    End Sub

    ''' <summary>
    ''' يبني قائمة الفحوص والملخص من حالة الجهاز
    ''' </summary>
    Public Shared Function Evaluate(facts As VelratoBranchMachineFacts, backupSqlMajor As Integer,
                                    backupFileBytes As Long, restoredBytes As Long) As VelratoBranchMachineReport
        Dim r As New VelratoBranchMachineReport() With {.Facts = facts}
        If facts Is Nothing OrElse Not facts.Connected Then
            Add(r, "sql", "محرك قاعدة البيانات", False, "لا يوجد SQL Server يعمل على هذا الجهاز بهذا الاسم")
            r.Summary = "لا يوجد SQL Server يعمل على هذا الجهاز. ثبّته من ملف التثبيت ثم أعد الفحص."
            Return r
        End If

        ' EngineEdition 4 is Express. This decides the " Express" label and whether the 10 GB size
        ' check applies.
        Dim express = facts.EngineEdition = 4
        Add(r, "sql", "محرك قاعدة البيانات", facts.MajorVersion >= MinimumMajorVersion,
            "SQL Server " + SqlYear(facts.MajorVersion) + If(express, " Express", String.Empty))

        ' A backup major of 16 against an engine major of 15 fails this check. Equal or older
        ' backups pass.
        If backupSqlMajor > 0 Then
            Add(r, "version", "إصدار المحرك مقابل نسخة الشركة", backupSqlMajor <= facts.MajorVersion,
                If(backupSqlMajor <= facts.MajorVersion, "مناسب لنسخة الشركة",
                   "نسخة الشركة من SQL Server " + SqlYear(backupSqlMajor) + " وهو أحدث من هذا المحرك"))
        End If
        Add(r, "admin", "حساب الفني على المحرك", facts.IsSysAdmin,
            If(facts.IsSysAdmin, "مسؤول", "ليس مسؤولًا على المحرك"))
        Add(r, "signin", "دخول أجهزة الفرع بحساب SQL", Not facts.WindowsSignInOnly,
            If(facts.WindowsSignInOnly, "غير مفعّل", "مفعّل"))
        Add(r, "tcp", "اتصال الشبكة (TCP)", facts.TcpEnabled, If(facts.TcpEnabled, "مفعّل", "غير مفعّل"))
        ' A port counts as known only when TCP is enabled and a static TcpPort was read. Otherwise
        ' the data source is built without a port.
        Dim portKnown = facts.TcpEnabled AndAlso facts.TcpPort <> String.Empty
        Add(r, "port", "منفذ ثابت", portKnown, If(portKnown, facts.TcpPort, "غير محدد"))
        ' A null FirewallRule, meaning not probed or the probe failed, fails the check but gets
        ' its own "could not confirm" detail.
        Add(r, "firewall", "قاعدة الجدار الناري", If(facts.FirewallRule Is Nothing, False, CBool(facts.FirewallRule)),
            If(facts.FirewallRule Is Nothing, "تعذر التأكد منها", If(CBool(facts.FirewallRule), "موجودة", "غير موجودة")))

        ' The need is three times the backup file size or the restored size, whichever is larger.
        ' For example, a 2147483648 byte backup and a 5 GB restore give a need of 6442450944
        ' bytes.
        Dim need = Math.Max(backupFileBytes * 3L, restoredBytes)
        ' The check passes when free space is unknown (negative), when nothing is needed, or when
        ' free bytes cover the need. For example, 4096 MB is 4294967296 bytes, which is below a
        ' 6442450944 byte need, so the check fails.
        Add(r, "disk", "المساحة الفارغة", facts.FreeMegabytes < 0 OrElse need <= 0L OrElse (facts.FreeMegabytes * 1024L * 1024L) >= need,
            If(facts.FreeMegabytes < 0,
               "تعذرت قراءتها",
               Megabytes(facts.FreeMegabytes * 1024L * 1024L) + If(need > 0, " (المطلوب " + Megabytes(need) + ")", String.Empty)))

        ' Express databases are capped at ExpressLimitBytes. The check runs only when a restored
        ' size is known.
        If express AndAlso restoredBytes > 0 Then
            Add(r, "size", "حجم قاعدة الشركة مقابل حد Express", restoredBytes < ExpressLimitBytes,
                Megabytes(restoredBytes) + " من 10 غيغابايت")
        End If

        ' The data source gets the static port only when portKnown is true. Otherwise it falls
        ' back to the instance name rule.
        r.DataSourceForPcs = DataSourceForPcs(facts.MachineName, facts.InstanceName, If(portKnown, facts.TcpPort, String.Empty))

        Dim missing = r.Items.Where(Function(i) Not i.Ok).Select(Function(i) MissingWord(i.Key)).ToList()
        ' Preparing is offered only when at least one check failed, every failed check is tcp,
        ' port, signin or firewall (the steps the script can change), and the engine is local. For
        ' example, failures on tcp and port allow it, while any disk failure blocks it.
        r.CanPrepare = missing.Count > 0 AndAlso
                       r.Items.Where(Function(i) Not i.Ok).All(Function(i) i.Key = "tcp" OrElse i.Key = "port" OrElse i.Key = "signin" OrElse i.Key = "firewall") AndAlso
                       facts.IsLocal

        ' Each failed check adds its phrase in item order, joined with an Arabic "and".
        r.Summary = If(missing.Count = 0, "هذا الجهاز جاهز ليكون خادم الفرع.",
            "ينقص هذا الجهاز: " + String.Join("، و", missing) + ".")
        Return r
    End Function

    Private Shared Function MissingWord(key As String) As String
        Select Case key
            Case "sql" : Return "إصدار أحدث من SQL Server"
            Case "version" : Return "محرك لا يقل عن إصدار محرك الشركة"
            Case "admin" : Return "الدخول بحساب مسؤول على SQL Server"
            Case "signin" : Return "تفعيل دخول SQL"
            Case "tcp" : Return "تفعيل اتصال الشبكة"
            Case "port" : Return "منفذ ثابت"
            Case "firewall" : Return "قاعدة الجدار الناري"
            Case "disk" : Return "مساحة فارغة تكفي"
            Case "size" : Return "إصدار غير Express لأن قاعدة الشركة أكبر من حدّه"
            Case Else : Return key
        End Select
    End Function

    ''' <summary>
    ''' 1610612736 bytes gives "1.5" gigabytes. Below 1 GiB the value is whole megabytes with a
    ''' floor of 1, so 500000 bytes shows as 1 megabyte.
    ''' </summary>
    Public Shared Function Megabytes(bytes As Long) As String
        If bytes >= 1073741824L Then
            Return (bytes / 1073741824.0).ToString("0.0", CultureInfo.InvariantCulture) + " غيغابايت"
        End If
        Return Math.Max(1L, bytes \ 1048576L).ToString(CultureInfo.InvariantCulture) + " ميغابايت"
    End Function

#End Region

#Region "تحضير الجهاز"

    ''' <summary> كلمة مرور SQL جديدة. تحافظ على سياسة تعقيد كلمة المرور في SQL Server </summary>
    Public Shared Function NewPassword(Optional length As Integer = 24) As String
        ' One random byte is drawn per character. Length must be at least 3, because the last
        ' three characters are replaced below.
        Dim raw(length - 1) As Byte
        Using rng = RandomNumberGenerator.Create()
            rng.GetBytes(raw)
        End Using
        ' The alphabet omits I, O, l, o, 0 and 1, and contains only letters and digits. This keeps
        ' the result within the [A-Za-z0-9] pattern required by BuildExpressInstallArguments.
        Const Alphabet As String = "ABCDEFGHJKLMNPQRSTUVWXYZabcdefghijkmnpqrstuvwxyz23456789"
        Dim sb As New StringBuilder(length)
        For Each b In raw
            sb.Append(Alphabet(b Mod Alphabet.Length))
        Next
        ' The fixed suffix guarantees an upper-case letter, a lower-case letter and a digit
        ' whatever the random part holds. The default 24 also falls inside the 8 to 64 length
        ' range.
        Return sb.ToString(0, length - 3) + "Sb7"
    End Function

    ''' <summary> يعيد رسالة إن لم يكن الملف ملف تثبيت SQL Server Express كاملًا، وإلا نصًا فارغًا </summary>
    Public Shared Function DescribeInstallerFile(installerFile As String) As String
        ' Only the file name is checked. A null path, a path ending in a separator, or a name not
        ' ending in .exe is rejected before anything else.
        Dim name = Path.GetFileName(If(installerFile, String.Empty))
        If name = String.Empty OrElse Not name.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then
            Return "اختر ملف تثبيت SQL Server Express الكامل (ملف exe)."
        End If
        ' Any name containing "SSEI", in any letter case, is treated as the small download
        ' bootstrapper rather than the full installer.
        If name.IndexOf("SSEI", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return "هذا ملف صغير ينزّل SQL Server من الإنترنت. أحضر ملف التثبيت الكامل (مثل SQLEXPR_x64_ENU.exe)."
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' وسائط التثبيت الصامت لمحرك SQL Server Express مع تفعيل اتصال TCP ودخول SQL
    ''' </summary>
    Public Shared Function BuildExpressInstallArguments(instanceName As String, saPassword As String,
                                                        windowsAdministrator As String) As String
        ' The instance name must start with a letter and have at most 16 letters, digits or
        ' underscores. The password must be 8 to 64 letters or digits. Neither can contain a space
        ' or quote that would break the argument string.
        If Not Regex.IsMatch(If(instanceName, String.Empty), "\A[A-Za-z][A-Za-z0-9_]{0,15}\z") Then
            Throw New ArgumentException("instanceName")
        End If
        If Not Regex.IsMatch(If(saPassword, String.Empty), "\A[A-Za-z0-9]{8,64}\z") Then
            Throw New ArgumentException("saPassword")
        End If

        ' BUILTIN\Administrators is always a sysadmin. An extra Windows account is put in front of
        ' it only if it has no double quote, and an account with one is silently left out.
        Dim admin = """BUILTIN\Administrators"""
        Dim extra = (If(windowsAdministrator, String.Empty)).Trim()
        If extra <> String.Empty AndAlso extra.IndexOf(""""c) < 0 Then
            admin = """" + extra + """ " + admin
        End If

        ' The install turns on TCP, turns off named pipes, sets mixed-mode sign-in with the given
        ' sa password, and makes the engine and the Browser service start automatically.
        Return "/Q /IACCEPTSQLSERVERLICENSETERMS /ACTION=Install /FEATURES=SQLEngine " +
               "/INSTANCENAME=" + instanceName + " /SECURITYMODE=SQL /SAPWD=""" + saPassword + """ /TCPENABLED=1 /NPENABLED=0 " +
               "/SQLSYSADMINACCOUNTS=" + admin + " /SQLSVCSTARTUPTYPE=Automatic /BROWSERSVCSTARTUPTYPE=Automatic " +
               "/UPDATEENABLED=0"
    End Function

    ''' <summary>
    ''' The rule allows inbound TCP on the given port for the domain and private profiles only.
    ''' </summary>
    Public Shared Function BuildFirewallAddArguments(port As Integer) As String
        Return "advfirewall firewall add rule name=""" + FirewallRuleName +
               """ dir=in action=allow protocol=TCP localport=" +
               port.ToString(CultureInfo.InvariantCulture) + " profile=domain,private"
    End Function

    ''' <summary>
    ''' FirewallRuleExists treats exit code 0 from this command as the rule being present.
    ''' </summary>
    Public Shared Function BuildFirewallShowArguments() As String
        Return "advfirewall firewall show rule name=""" + FirewallRuleName + """"
    End Function

    ''' <summary>
    ''' برنامج تجهيز واحد يعمل بصلاحيات المسؤول. كل فشل يعود برمز خروج يترجمه PrepareFailureText
    ''' </summary>
    Public Shared Function BuildPrepareScript(plan As VelratoBranchPreparePlan, saPassword As String) As String
        If plan Is Nothing Then Throw New ArgumentNullException("plan")
        ' Ports below 1024 and above 65535 are rejected before any script text is built.
        If plan.Port < 1024 OrElse plan.Port > 65535 Then Throw New ArgumentException("port")
        ' A blank instance means the default instance. It must still match the same name pattern
        ' the installer arguments use.
        Dim instance = If(String.IsNullOrWhiteSpace(plan.InstanceName), "MSSQLSERVER", plan.InstanceName.Trim())
        If Not Regex.IsMatch(instance, "\A[A-Za-z][A-Za-z0-9_]{0,15}\z") Then Throw New ArgumentException("instanceName")
        Dim port = plan.Port.ToString(CultureInfo.InvariantCulture)

        Dim lines As New List(Of String) From {"@echo off", "setlocal"}

        If Not String.IsNullOrWhiteSpace(plan.InstallerFile) Then
            ' A double quote would break the quoting in the batch line, and a percent sign would
            ' be expanded by cmd, so both are refused.
            If plan.InstallerFile.IndexOf(""""c) >= 0 OrElse plan.InstallerFile.IndexOf("%"c) >= 0 Then
                Throw New ArgumentException("installerFile")
            End If
            lines.Add("""" + plan.InstallerFile + """ " + BuildExpressInstallArguments(instance, saPassword, plan.WindowsAdministrator))
            ' Any nonzero installer result, negative codes included, stops the script with 11.
            lines.Add("if %errorlevel% neq 0 exit /b 11")
        End If

        ' معرّف النسخة (مثل MSSQL16.SILABRANCH) يُقرأ من السجل
        lines.Add("set IID=")
        ' Inside a batch file the loop variable needs %%, and ^ escapes the pipe and redirect
        ' inside the for command. The third token of the matching reg query line is the instance
        ' ID, which goes into IID.
        lines.Add("for /f ""tokens=3"" %%i in ('reg query ""HKLM\SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL"" /v " + instance +
                  " /reg:64 2^>nul ^| find /i """ + instance + """') do set IID=%%i")
        lines.Add("if ""%IID%""=="""" exit /b 12")
        ' NET points at the instance's MSSQLServer key, which the TCP and LoginMode writes below
        ' use. /reg:64 keeps them in the 64-bit registry view.
        lines.Add("set NET=HKLM\SOFTWARE\Microsoft\Microsoft SQL Server\%IID%\MSSQLServer")

        If plan.EnableTcp Then
            ' Each registry write exits with 13 or 14 as soon as it fails, so later steps never
            ' run on a half-configured engine.
            lines.Add("reg add ""%NET%\SuperSocketNetLib\Tcp"" /v Enabled /t REG_DWORD /d 1 /f /reg:64 >nul || exit /b 13")
            lines.Add("reg add ""%NET%\SuperSocketNetLib\Tcp\IPAll"" /v TcpPort /t REG_SZ /d " + port + " /f /reg:64 >nul || exit /b 13")
            ' The dynamic port list is emptied so the engine listens only on the static TcpPort.
            lines.Add("reg add ""%NET%\SuperSocketNetLib\Tcp\IPAll"" /v TcpDynamicPorts /t REG_SZ /d """" /f /reg:64 >nul || exit /b 13")
        End If

        If plan.EnableSqlSignIn Then
            ' LoginMode 2 is mixed mode, meaning Windows and SQL sign-in.
            lines.Add("reg add ""%NET%"" /v LoginMode /t REG_DWORD /d 2 /f /reg:64 >nul || exit /b 14")
        End If

        If plan.EnableTcp OrElse plan.EnableSqlSignIn Then
            ' The engine reads these registry settings at service start, so it is restarted.
            ' Errors from stopping are ignored in case it was already stopped, but a failed start
            ' exits with 15.
            lines.Add("net stop """ + ServiceName(instance) + """ /y >nul 2>&1")
            lines.Add("net start """ + ServiceName(instance) + """ >nul || exit /b 15")
        End If

        If plan.AddFirewallRule Then
            ' Deleting the rule first means a repeated run leaves one rule. A missing rule here is
            ' not an error.
            lines.Add("netsh advfirewall firewall delete rule name=""" + FirewallRuleName + """ >nul 2>&1")
            lines.Add("netsh " + BuildFirewallAddArguments(plan.Port) + " >nul || exit /b 16")
        End If

        ' Reaching the end means every chosen step succeeded, so the script exits with 0.
        lines.Add("exit /b 0")
        Return String.Join(vbCrLf, lines) + vbCrLf
    End Function

    ''' <summary> رسالة عربية لكل رمز خروج </summary>
    Public Shared Function PrepareFailureText(exitCode As Integer) As String
        ' The codes match the script's exits 11 to 16, the runner's 1223 for a declined prompt,
        ' and -1 for a failure to launch. Any other code, including the -2 timeout, gets the
        ' generic message.
        Select Case exitCode
            Case -1 : Return "تعذر تشغيل التجهيز على هذا الجهاز. أعد المحاولة، وإن تكرر فاتصل بالدعم."
            Case 11 : Return "لم يكتمل تثبيت SQL Server. راجع ملف التثبيت ثم أعد المحاولة."
            Case 12 : Return "لم يُعثر على محرك قاعدة البيانات بعد التثبيت. أعد تشغيل الجهاز ثم أعد الفحص."
            Case 13 : Return "تعذر تفعيل اتصال الشبكة في SQL Server."
            Case 14 : Return "تعذر تفعيل دخول SQL."
            Case 15 : Return "تعذر إعادة تشغيل خدمة قاعدة البيانات. أعد تشغيل الجهاز ثم أعد الفحص."
            Case 16 : Return "تعذرت إضافة قاعدة الجدار الناري."
            Case 1223 : Return "لم يُمنح إذن ويندوز. لم يتغير شيء."
            Case Else : Return "لم يكتمل تجهيز الجهاز. أعد المحاولة."
        End Select
    End Function

    ''' <summary> ينفذ خطة تجهيز واحدة ثم ينظف ملفاتها المؤقتة </summary>
    Public Shared Function Prepare(plan As VelratoBranchPreparePlan, runner As ISilaBranchElevatedRunner,
                                   Optional timeoutMilliseconds As Integer = 45 * 60 * 1000) As VelratoBranchPrepareResult
        Dim result As New VelratoBranchPrepareResult()
        ' A null plan is not checked here. BuildPrepareScript throws for it inside the Try, which
        ' turns it into exit code -1.
        If runner Is Nothing Then Throw New ArgumentNullException("runner")

        ' A GUID-named folder gives each run its own script file.
        Dim workDir = Path.Combine(Path.GetTempPath(), "VelratoBranchPrepare-" + Guid.NewGuid().ToString("N"))
        Dim script = Path.Combine(workDir, "prepare.cmd")
        Try
            Directory.CreateDirectory(workDir)
            ' The script is written without a byte order mark so cmd reads its first line as
            ' "@echo off". A fresh password is generated and embedded in the script.
            File.WriteAllText(script, BuildPrepareScript(plan, NewPassword()), New UTF8Encoding(False))

            ' The runner's code decides everything that follows: 0 is success, 1223 sets Declined,
            ' and every other code is mapped through PrepareFailureText.
            result.ExitCode = runner.Run(CommandInterpreter(), "/c """ + script + """", timeoutMilliseconds)
            result.Declined = result.ExitCode = 1223
            result.Ok = result.ExitCode = 0
            result.Message = If(result.Ok, "تم تجهيز الجهاز. أعد الفحص.",
                                PrepareFailureText(result.ExitCode))
        Catch ex As Exception
            result.ExitCode = -1
            result.Message = PrepareFailureText(-1)
        Finally
            Try
                ' After a timeout (-2) cmd may still be reading the script, so it is kept.
                If result.ExitCode <> -2 AndAlso File.Exists(script) Then File.Delete(script)
                ' The folder is removed non-recursively, so it stays whenever the script was kept.
                ' Cleanup errors are swallowed so they never change the result.
                If Directory.Exists(workDir) Then Directory.Delete(workDir, False)
            Catch
            End Try
        End Try
        Return result
    End Function

    Friend Shared Function CommandInterpreter() As String
        ' The full System32 path is built from the Windows folder, so the search path is not
        ' consulted for cmd.exe.
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Windows), "System32", "cmd.exe")
    End Function

#End Region

    ''' <summary> القراءة الحقيقية للجهاز </summary>
    Private NotInheritable Class RealProbe
        Implements ISilaBranchMachineProbe

        ''' <summary>
        ''' The value names under this key are instance names, and each value's data is the instance
        ''' ID used to find its Setup key.
        ''' </summary>
        Private Const InstanceNames As String = "SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL"

        Public Function ListInstances() As List(Of VelratoBranchSqlInstance) Implements ISilaBranchMachineProbe.ListInstances
            Dim list As New List(Of VelratoBranchSqlInstance)()
            ' The 64-bit view is read first. An instance listed in both views is added once, with
            ' its 64-bit entry, and a failure in one view does not stop the other.
            For Each view In {RegistryView.Registry64, RegistryView.Registry32}
                Try
                    Using hive = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view)
                        Using names = hive.OpenSubKey(InstanceNames)
                            ' A view with no instance key is skipped by moving on to the next
                            ' view.
                            If names Is Nothing Then Continue For
                            For Each value In names.GetValueNames()
                                Dim instanceName = value
                                ' The name match ignores letter case, matching how the other
                                ' instance name comparisons in this class work.
                                If list.Any(Function(i) String.Equals(i.InstanceName, instanceName,
                                    StringComparison.OrdinalIgnoreCase)) Then Continue For
                                Dim instance As New VelratoBranchSqlInstance() With {
                                    .InstanceName = instanceName,
                                    .InstanceId = Convert.ToString(names.GetValue(instanceName), CultureInfo.InvariantCulture)}
                                ' Version and Edition are read from the same view as the instance
                                ' name. If the Setup key is missing, both stay unset and the
                                ' instance is still listed.
                                Using setup = hive.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\" + instance.InstanceId + "\Setup")
                                    If setup IsNot Nothing Then
                                        instance.Version = Convert.ToString(setup.GetValue("Version"), CultureInfo.InvariantCulture)
                                        instance.Edition = Convert.ToString(setup.GetValue("Edition"), CultureInfo.InvariantCulture)
                                    End If
                                End Using
                                list.Add(instance)
                            Next
                        End Using
                    End Using
                Catch
                End Try
            Next
            Return list
        End Function

        Public Function FirewallRuleExists(ruleName As String) As Boolean? Implements ISilaBranchMachineProbe.FirewallRuleExists
            Try
                ' netsh.exe is run from the system directory with no window, and its output is
                ' captured and discarded.
                Dim psi As New ProcessStartInfo(Path.Combine(Environment.SystemDirectory, "netsh.exe"),
                    BuildFirewallShowArguments()) With {
                    .UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardOutput = True}
                Using p = Process.Start(psi)
                    ' The output is read to the end before waiting, so a full output pipe cannot
                    ' block netsh from exiting.
                    p.StandardOutput.ReadToEnd()
                    If Not p.WaitForExit(5000) Then Return Nothing
                    ' An exit code of 0 is reported as true and any other code as false. A timeout
                    ' after 5 seconds, or any exception, returns Nothing, meaning unknown.
                    Return p.ExitCode = 0
                End Using
            Catch
                Return Nothing
            End Try
        End Function
    End Class

    ''' <summary> يشغّل برنامجًا بصلاحيات المسؤول عبر UAC وينتظر انتهاءه </summary>
    Public NotInheritable Class RunAsRunner
        Implements ISilaBranchElevatedRunner

        ''' <summary>
        ''' When set, this handle is the parent window for the shell's error dialog, and ErrorDialog
        ''' is turned on.
        ''' </summary>
        Public Property OwnerHandle As IntPtr = IntPtr.Zero

        ''' <summary> يعيد رمز خروج البرنامج، أو 1223 إن رُفض إذن UAC، أو -2 عند انتهاء المهلة، أو -1 عند الفشل </summary>
        Public Function Run(fileName As String, arguments As String,
                            timeoutMilliseconds As Integer) As Integer Implements ISilaBranchElevatedRunner.Run
            Try
                If Not File.Exists(fileName) Then
                    Trace.WriteLine("Branch elevated start: program not found")
                    Return -1
                End If
                ' The runas verb only works through the shell, so UseShellExecute must be true.
                ' That is also why output cannot be redirected here.
                Dim psi As New ProcessStartInfo(fileName, arguments) With {
                    .UseShellExecute = True,
                    .Verb = "runas",
                    .WindowStyle = ProcessWindowStyle.Hidden,
                    .ErrorDialogParentHandle = OwnerHandle
                }
                If OwnerHandle <> IntPtr.Zero Then
                    psi.ErrorDialog = True
                End If

                Using p = Process.Start(psi)
                    If p Is Nothing Then
                        Return -1
                    End If
                    ' On timeout the process is left running and -2 is returned. Prepare then
                    ' keeps the script file in place.
                    If Not p.WaitForExit(timeoutMilliseconds) Then
                        Return -2
                    End If
                    Return p.ExitCode
                End Using
            Catch declinedEx As Win32Exception When declinedEx.NativeErrorCode = 1223
                ' Win32 error 1223 is the code for a cancelled operation, which the shell raises
                ' when the elevation prompt is declined.
                Return 1223
            Catch win32Ex As Win32Exception
                Dim msg = "Branch elevated start failed: Win32 " & win32Ex.NativeErrorCode.ToString(
                    CultureInfo.InvariantCulture) & " " & win32Ex.Message
                Trace.WriteLine(msg)
                Try
                    ' Errors from writing the log are swallowed, so logging cannot change the -1
                    ' result. Exceptions other than Win32Exception are not caught here and reach
                    ' the caller.
                    VelratoServicePaths.WriteLog("installer", msg)
                Catch
                End Try
                Return -1
            End Try
        End Function
    End Class

End Class
