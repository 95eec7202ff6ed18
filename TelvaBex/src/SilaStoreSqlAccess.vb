' Reads server, port and permission facts from the store database, then creates or resets a SQL
' login that belongs to the sila_store_connector role, with a random password. It checks by
' impersonation that the login can read the catalog but cannot write invoices, and it can format
' either a setup script or connection details. Inspect and CreateOrReset each open their own
' connection through the repository and run SQL through its shared Scalar, Table and Exec helpers.
' ConnectionText combines the Info from Inspect with the Account from CreateOrReset. No state is
' kept between calls.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaStoreSqlAccess
    ''' <summary>
    ''' The constructor is private, so the class is only used through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Holds the result of Inspect. A Port of 0 means no port could be found or TCP is disabled.
    ''' </summary>
    Public Class Info
        Public Property Server As String = ""
        Public Property Instance As String = ""
        Public Property Port As Integer
        Public Property DynamicPort As Boolean
        Public Property TcpDisabled As Boolean
        Public Property Database As String = ""
        Public Property IntegratedOnly As Boolean
        Public Property CanCreateLogin As Boolean
        Public Property ConnectorMembers As Integer
        Public Property LoginName As String = ""
    End Class

    ''' <summary>
    ''' Holds the result of CreateOrReset. Password is the generated plaintext, and Verified is true
    ''' only when all three impersonation tests pass.
    ''' </summary>
    Public Class Account
        Public Property Login As String = ""
        Public Property Password As String = ""
        Public Property Verified As Boolean
    End Class

    Public Shared Function Inspect(repo As VelratoStoreRepository) As Info
        Dim value As New Info()
        Using cn = repo.Open()
            ' Returns a single row. CanLogin adds two role checks, so it ranges from 0 to 2, and
            ' ISNULL turns a NULL answer into 0.
            Dim props = VelratoStoreRepository.Table(cn, Nothing, "SELECT CONVERT(nvarchar(128),SERVERPROPERTY('MachineName')) M," &
                "CONVERT(nvarchar(128),SERVERPROPERTY('InstanceName')) I,CONVERT(int,SERVERPROPERTY('IsIntegratedSecurityOnly')) Integ," &
                "DB_NAME() Db,ISNULL(IS_SRVROLEMEMBER('sysadmin'),0)+ISNULL(IS_SRVROLEMEMBER('securityadmin'),0) CanLogin").Rows(0)
            value.Server = Convert.ToString(props("M"))
            value.Instance = Convert.ToString(props("I"))
            value.IntegratedOnly = Convert.ToInt32(props("Integ")) = 1
            value.Database = Convert.ToString(props("Db"))
            ' Because of OrElse, the explicit ALTER ANY LOGIN permission is queried only when the
            ' caller holds neither role.
            value.CanCreateLogin = Convert.ToInt32(props("CanLogin")) > 0 OrElse Convert.ToInt32(VelratoStoreRepository.Scalar(cn, Nothing, "SELECT ISNULL(HAS_PERMS_BY_NAME(NULL,NULL,'ALTER ANY LOGIN'),0)")) = 1
            Try
                ' local_tcp_port is NULL for non-TCP sessions, so Port stays 0. A SqlException
                ' here also leaves Port at 0.
                Dim port = VelratoStoreRepository.Scalar(cn, Nothing, "SELECT local_tcp_port FROM sys.dm_exec_connections WHERE session_id=@@SPID")
                If port IsNot Nothing AndAlso Not IsDBNull(port) Then value.Port = Convert.ToInt32(port)
            Catch ex As SqlException
                value.Port = 0
            End Try
            ' منفذ الاستماع الفعلي من سجل التكوين. الاستعلام السابق يعطي الرقم فقط في الاتصالات عبر TCP.
            Try
                Dim cfg = Convert.ToString(VelratoStoreRepository.Scalar(cn, Nothing,
                    "DECLARE @v nvarchar(100); EXEC master.dbo.xp_instance_regread N'HKEY_LOCAL_MACHINE', N'Software\Microsoft\MSSQLServer\MSSQLServer\SuperSocketNetLib\Tcp\IPAll', N'TcpPort', @v OUTPUT; SELECT @v"))
                Dim dyn = Convert.ToString(VelratoStoreRepository.Scalar(cn, Nothing,
                    "DECLARE @v nvarchar(100); EXEC master.dbo.xp_instance_regread N'HKEY_LOCAL_MACHINE', N'Software\Microsoft\MSSQLServer\MSSQLServer\SuperSocketNetLib\Tcp\IPAll', N'TcpDynamicPorts', @v OUTPUT; SELECT @v"))
                Dim n As Integer
                ' The session port takes priority, then the static TcpPort, then TcpDynamicPorts.
                ' For example, with Port 0, cfg "" and dyn "49712", Port becomes 49712 and
                ' DynamicPort becomes True.
                If value.Port = 0 AndAlso Integer.TryParse(cfg, n) AndAlso n > 0 Then value.Port = n
                If value.Port = 0 AndAlso Integer.TryParse(dyn, n) AndAlso n > 0 Then value.Port = n
                ' DynamicPort is set only when the static port is blank and a nonzero dynamic port
                ' is configured.
                value.DynamicPort = String.IsNullOrWhiteSpace(cfg) AndAlso Not String.IsNullOrWhiteSpace(dyn) AndAlso dyn.Trim() <> "0"
                Dim tcp = VelratoStoreRepository.Scalar(cn, Nothing,
                    "DECLARE @v int; EXEC master.dbo.xp_instance_regread N'HKEY_LOCAL_MACHINE', N'Software\Microsoft\MSSQLServer\MSSQLServer\SuperSocketNetLib\Tcp', N'Enabled', @v OUTPUT; SELECT @v")
                ' A missing registry value comes back as NULL and leaves TcpDisabled False. Only
                ' an explicit 0 marks TCP as disabled.
                value.TcpDisabled = tcp IsNot Nothing AndAlso Not IsDBNull(tcp) AndAlso Convert.ToInt32(tcp) = 0
                ' Clearing Port here makes ConnectionText fall back to the instance name.
                If value.TcpDisabled Then value.Port = 0
            Catch ex As SqlException
                ' If a registry read fails, any port found earlier is kept and TcpDisabled keeps
                ' its default of False.
                value.DynamicPort = False
            End Try
            Try
                ' Counts only enabled SQL-authentication logins (type S) whose database user is a
                ' member of the role.
                value.ConnectorMembers = Convert.ToInt32(VelratoStoreRepository.Scalar(cn, Nothing, "SELECT COUNT(*) FROM sys.database_role_members m JOIN sys.database_principals r ON r.principal_id=m.role_principal_id JOIN sys.database_principals u ON u.principal_id=m.member_principal_id JOIN sys.server_principals l ON l.sid=u.sid WHERE r.name=N'sila_store_connector' AND l.is_disabled=0 AND l.type=N'S'"))
            Catch ex As SqlException
                value.ConnectorMembers = 0
            End Try
            ' LoginName is read only when the repository reports a ready v2 schema. Otherwise it
            ' stays "".
            If VelratoStoreRepository.Ready(cn) AndAlso VelratoStoreRepository.HasV2(cn, Nothing) Then value.LoginName = Convert.ToString(VelratoStoreRepository.Scalar(cn, Nothing, "SELECT ISNULL(SqlLoginName,N'') FROM sila_store.Settings WHERE Id=1"))
        End Using
        Return value
    End Function

    Public Shared Function SuggestedLogin(database As String) As String
        ' Example: "Acme Sales" becomes "Acme_Sales", giving "sila_store_Acme_Sales". Leading and
        ' trailing underscores are trimmed, and an empty result becomes "company". The prefix
        ' starts with a letter and the cap is 100, so the suggestion fits ValidLoginName.
        Dim safe = Regex.Replace(If(database, ""), "[^A-Za-z0-9_]", "_").Trim("_"c)
        If safe = "" Then safe = "company"
        Dim result = "sila_store_" & safe
        Return If(result.Length <= 100, result, result.Substring(0, 100))
    End Function

    Public Shared Function ValidLoginName(name As String) As Boolean
        ' Accepts 3 to 100 characters, starting with an ASCII letter.
        Return Regex.IsMatch(If(name, ""), "^[A-Za-z][A-Za-z0-9_]{2,99}$")
    End Function

    Public Shared Function NewPassword() As String
        ' The full alphabet leaves out look-alike characters such as I, O, l, 0 and 1.
        Const all = "ABCDEFGHJKLMNPQRSTUVWXYZabcdefghijkmnopqrstuvwxyz23456789-_.!#*+"
        Dim items As New List(Of Char)()
        Using random = RandomNumberGenerator.Create()
            ' Turns 4 random bytes into a 32-bit value and takes it modulo the alphabet length to
            ' pick an index.
            Dim pick = Function(source As String) As Char
                           Dim raw(3) As Byte
                           random.GetBytes(raw)
                           Return source(CInt(BitConverter.ToUInt32(raw, 0) Mod CUInt(source.Length)))
                       End Function
            ' Taking one character from each class guarantees every class appears. The loop then
            ' pads the password to 24 characters from the full alphabet.
            items.Add(pick("ABCDEFGHJKLMNPQRSTUVWXYZ"))
            items.Add(pick("abcdefghijkmnopqrstuvwxyz"))
            items.Add(pick("23456789"))
            items.Add(pick("-_.!#*+"))
            While items.Count < 24
                items.Add(pick(all))
            End While
            ' A Fisher–Yates shuffle moves the four guaranteed characters away from their fixed
            ' first positions.
            For i = items.Count - 1 To 1 Step -1
                Dim raw(3) As Byte
                random.GetBytes(raw)
                Dim j = CInt(BitConverter.ToUInt32(raw, 0) Mod CUInt(i + 1))
                Dim h = items(i) : items(i) = items(j) : items(j) = h
            Next
        End Using
        Return New String(items.ToArray())
    End Function

    Public Shared Function CreateOrReset(repo As VelratoStoreRepository, login As String) As Account
        ' The name is validated before any SQL runs, because it is used inside dynamic statements.
        If Not ValidLoginName(login) Then Throw New InvalidOperationException("اسم الدخول يبدأ بحرف إنجليزي ويحتوي حروفًا إنجليزية وأرقامًا وشرطة سفلية فقط.")
        Dim password = NewPassword()
        Dim value As New Account With {.Login = login, .Password = password}
        Using cn = repo.Open()
            repo.Demand(cn, Nothing, "BarSecurity")
            ' DATABASE_PRINCIPAL_ID returns NULL when the role is missing, and without the role
            ' the login would have no catalog access.
            If IsDBNull(VelratoStoreRepository.Scalar(cn, Nothing, "SELECT DATABASE_PRINCIPAL_ID(N'sila_store_connector')")) Then Throw New InvalidOperationException("دور المتجر غير موجود؛ نفّذ «تهيئة المتجر» أولًا.")
            ' Can be run again safely: it creates the login or resets its password, creates the
            ' user or remaps it to the login, and adds role membership only if absent. QUOTENAME
            ' with a quote character embeds the password parameter as a literal.
            VelratoStoreRepository.Exec(cn, Nothing,
                "DECLARE @sql nvarchar(max);" &
                "IF SUSER_ID(@login) IS NULL SET @sql=N'CREATE LOGIN '+QUOTENAME(@login)+N' WITH PASSWORD='+QUOTENAME(@pwd,'''')+N', CHECK_POLICY=ON, CHECK_EXPIRATION=OFF, DEFAULT_DATABASE='+QUOTENAME(DB_NAME()) " &
                "ELSE SET @sql=N'ALTER LOGIN '+QUOTENAME(@login)+N' WITH PASSWORD='+QUOTENAME(@pwd,'''')+N', CHECK_EXPIRATION=OFF'; EXEC(@sql);" &
                "IF DATABASE_PRINCIPAL_ID(@login) IS NULL SET @sql=N'CREATE USER '+QUOTENAME(@login)+N' FOR LOGIN '+QUOTENAME(@login) " &
                "ELSE SET @sql=N'ALTER USER '+QUOTENAME(@login)+N' WITH LOGIN='+QUOTENAME(@login); EXEC(@sql);" &
                "IF ISNULL(IS_ROLEMEMBER(N'sila_store_connector',@login),0)=0 BEGIN SET @sql=N'ALTER ROLE sila_store_connector ADD MEMBER '+QUOTENAME(@login); EXEC(@sql); END;",
                "@login", login, "@pwd", password)
            ' التحقق الحقيقي: اختبر صلاحيات الحساب نفسه عبر EXECUTE AS.
            ' ينتهي كل اختبار دائمًا بـ REVERT، فيبقى الحرمان من الكتابة كاملًا.
            Try
                ' Under impersonation, R is 1 when the catalog view is readable and K is 1 when
                ' the category table is absent or readable; a failure stores the negative error
                ' number. The UPDATE with WHERE 1=0 changes no rows, but it still needs
                ' permission, so D records its error number. REVERT runs after both CATCH blocks.
                Dim check = VelratoStoreRepository.Table(cn, Nothing,
                    "DECLARE @read int=0,@denied int=0,@cat int=1; EXECUTE AS LOGIN=@login;" &
                    "BEGIN TRY SELECT TOP(1) @read=1 FROM sila_store.v1_products; SET @read=1; END TRY BEGIN CATCH SET @read=-ERROR_NUMBER(); END CATCH;" &
                    "IF OBJECT_ID(N'dbo.TblItemCategory') IS NOT NULL BEGIN BEGIN TRY SELECT TOP(1) @cat=1 FROM dbo.TblItemCategory; END TRY BEGIN CATCH SET @cat=-ERROR_NUMBER(); END CATCH; END;" &
                    "BEGIN TRY UPDATE dbo.TblFatora SET Del=Del WHERE 1=0; END TRY BEGIN CATCH SET @denied=ERROR_NUMBER(); END CATCH;REVERT; SELECT @read R,@denied D,@cat K;",
                    "@login", login).Rows(0)
                ' Error 229 is SQL Server's permission-denied error. For example, R=1, D=0 and K=1
                ' means the update was allowed, so Verified is False.
                value.Verified = Convert.ToInt32(check("R")) = 1 AndAlso Convert.ToInt32(check("D")) = 229 AndAlso Convert.ToInt32(check("K")) = 1
            Catch ex As SqlException
                ' If impersonation itself fails, the login still exists but is reported as
                ' unverified.
                value.Verified = False
            End Try
            ' Storing the name only on the v2 schema matches where Inspect reads it back.
            If VelratoStoreRepository.HasV2(cn, Nothing) Then VelratoStoreRepository.Exec(cn, Nothing, "UPDATE sila_store.Settings SET SqlLoginName=@l,SqlLoginCreatedUtc=SYSUTCDATETIME() WHERE Id=1", "@l", login)
            ' Only the login name goes into the log message, not the password.
            VelratoStoreRepository.LogTo(cn, Nothing, "info", "sql", "login_ready", "حساب SQL للمتجر جاهز: " & login & If(value.Verified, " (يقرأ الكتالوج ولا يكتب في الفواتير)", ""), Nothing, repo.Actor)
            repo.Audit(cn, Nothing, "sql_login", login)
        End Using
        Return value
    End Function

    Public Shared Function Script(login As String, database As String) As String
        ' The <PASSWORD> placeholder is meant to be replaced by hand. The database name is escaped
        ' by doubling ].
        Return "USE [" & database.Replace("]", "]]") & "];" & vbCrLf & "CREATE LOGIN [" & login & "] WITH PASSWORD = N'<PASSWORD>', CHECK_POLICY = ON, CHECK_EXPIRATION = OFF, DEFAULT_DATABASE = [" & database.Replace("]", "]]") & "];" & vbCrLf & "CREATE USER [" & login & "] FOR LOGIN [" & login & "];" & vbCrLf & "ALTER ROLE sila_store_connector ADD MEMBER [" & login & "];"
    End Function

    Public Shared Function ConnectionText(info As Info, account As Account) As String
        ' The instance name is appended only when no port is known. For example, Server "SRV" with
        ' Instance "SHOP" gives "SRV\SHOP" when Port is 0, and just "SRV" when Port is 1433.
        Dim host = info.Server & If(info.Instance <> "" AndAlso info.Port <= 0, "\" & info.Instance, "")
        ' The port is formatted with the invariant culture. A port of zero or less shows a prompt
        ' to ask the network administrator.
        Return "Host: " & host & vbCrLf & "Port: " & If(info.Port > 0, info.Port.ToString(Globalization.CultureInfo.InvariantCulture), "(اسأل مسؤول الشبكة)") & vbCrLf & "Database: " & info.Database & vbCrLf & "Username: " & account.Login & vbCrLf & "Password: " & account.Password
    End Function
End Class
