''' <summary>
''' المصدر الرسمي لإعدادات الاتصال. في الأونلاين تُقرأ الإعدادات من VelratoCloudRuntime
''' ولا تُحفظ في My.Settings، وعند تفعيل نسخة محلية تُقرأ من لقطتها، وفي الديسكتوب
''' تظل My.Settings كما كانت. كل أكواد النظام تمر عبر هذه الخصائص لذا يكفي التوجيه هنا.
''' </summary>
Public NotInheritable Class VelratoConnectionSettings

    ' ===== لقطة الإعدادات المحلية =====
    ' عند تفعيل نسخة محلية تُوجَّه خصائص الاتصال (server_name/name_sa/pas_sa/
    ' Database/CnDataBase) إلى هذه اللقطة دون أن تُكتب في My.Settings.
    Private Shared _localCopy As SilaBranchLocalProfile

    Public Shared ReadOnly Property LocalCopyActive() As Boolean
        Get
            Return System.Threading.Volatile.Read(_localCopy) IsNot Nothing
        End Get
    End Property

    Public Shared ReadOnly Property LocalCopy() As SilaBranchLocalProfile
        Get
            Return System.Threading.Volatile.Read(_localCopy)
        End Get
    End Property

    ''' <summary>
    ''' Throws on a null profile. Otherwise it stores the result of profile.Copy() rather than the
    ''' caller's instance, so later changes to the caller's object do not reach the routed
    ''' properties.
    ''' </summary>
    Public Shared Sub ActivateLocalCopy(ByVal profile As SilaBranchLocalProfile)
        If profile Is Nothing Then Throw New ArgumentNullException("profile")
        System.Threading.Volatile.Write(_localCopy, profile.Copy())
    End Sub

    ''' <summary>
    ''' Clearing the snapshot sends every getter back to the online runtime or to My.Settings. The
    ''' values written to My.Settings while the snapshot was active are left as they are.
    ''' </summary>
    Public Shared Sub DeactivateLocalCopy()
        System.Threading.Volatile.Write(_localCopy, Nothing)
    End Sub

    ' صدى: أثناء النسخة المحلية تُتجاهل الكتابة التي تطابق قيمة اللقطة
    ' (لا كتابة في القرص ولا خطأ). المقارنة تستخدم Ordinal.
    Private Shared Function IsLocalEcho(ByVal value As String, ByVal localValue As System.Func(Of SilaBranchLocalProfile, String)) As Boolean
        ' The snapshot is read once, so the null check and the comparison both use the same
        ' profile even if another thread deactivates it in between.
        Dim lc = System.Threading.Volatile.Read(_localCopy)
        ' A null value compares as an empty string, and with no snapshot the result is always
        ' False. For example, if the snapshot Server is "A", setting server_name to "A" is
        ' silently ignored, while setting "B" falls through to the online check and the
        ' My.Settings write.
        Return lc IsNot Nothing AndAlso String.Equals(If(value, ""), localValue(lc), System.StringComparison.Ordinal)
    End Function

    ' يبني سلسلة اتصال الشركة في الأونلاين من إعدادات الربط المحفوظة في My.Settings.
    Friend Shared Function OnlineCompanyConnectionString(ByVal database As String, ByVal timeoutSeconds As Integer) As String
        ' A null, empty or whitespace database name is rejected before any settings are read.
        If String.IsNullOrWhiteSpace(database) Then Throw New ArgumentException("database")
        ' Built straight from My.Settings, not from the routed properties, so neither a local
        ' snapshot nor the online profile changes the base server, login or registry database used
        ' here.
        Dim startup As New SilaStartupConnectionProfile(
            My.Settings.server_name,
            My.Settings.name_sa,
            My.Settings.pas_sa,
            My.Settings.Company_db,
            False)
        Dim overlay As New System.Data.SqlClient.SqlConnectionStringBuilder(
            SilaStartupConnectionDefaults.BuildCompanyConnectionString(startup, database, SilaBranchFallback.OnlineAccessPort))
        ' Clamps the timeout to at least one second, so 0 or -5 become 1 and 30 stays 30.
        overlay.ConnectTimeout = Math.Max(1, timeoutSeconds)
        ' The overlaid string is passed to SessionConnectionString together with the database
        ' name, and that call's result is what gets returned.
        Return SilaCompanyLinkState.SessionConnectionString(overlay.ConnectionString, database)
    End Function

    ' ==========================================================
    ' إعدادات الربط (الأصل / Company_db)
    ' ==========================================================
    Public Shared Property server_name() As String
        Get
            ' Getters use this precedence: the local snapshot first, then the online profile when
            ' IsOnline, then My.Settings.
            Dim lc = System.Threading.Volatile.Read(_localCopy)
            If lc IsNot Nothing Then Return lc.Server
            If SilaCloudRuntime.IsOnline Then Return SilaCloudRuntime.Profile.SqlServer
            Return My.Settings.server_name
        End Get
        Set(ByVal value As String)
            ' The echo check runs before the online-binding check. Writing back the snapshot's own
            ' value therefore returns quietly even while online binding would otherwise throw.
            If IsLocalEcho(value, Function(p) p.Server) Then Return
            ' Reads are switched by IsOnline, but writes are blocked by IsOnlineBinding, a
            ' separate flag.
            If SilaCloudRuntime.IsOnlineBinding Then Throw New InvalidOperationException("إعدادات الأونلاين تُدار من شاشة الربط.")
            My.Settings.server_name = value
        End Set
    End Property

    Public Shared Property name_sa() As String
        Get
            Dim lc = System.Threading.Volatile.Read(_localCopy)
            If lc IsNot Nothing Then Return lc.Login
            If SilaCloudRuntime.IsOnline Then Return SilaCloudRuntime.Profile.SqlUser
            Return My.Settings.name_sa
        End Get
        Set(ByVal value As String)
            If IsLocalEcho(value, Function(p) p.Login) Then Return
            If SilaCloudRuntime.IsOnlineBinding Then Throw New InvalidOperationException("إعدادات الأونلاين تُدار من شاشة الربط.")
            My.Settings.name_sa = value
        End Set
    End Property

    Public Shared Property pas_sa() As String
        Get
            Dim lc = System.Threading.Volatile.Read(_localCopy)
            If lc IsNot Nothing Then Return lc.LoginPassword
            If SilaCloudRuntime.IsOnline Then Return SilaCloudRuntime.Profile.SqlPassword
            Return My.Settings.pas_sa
        End Get
        Set(ByVal value As String)
            If IsLocalEcho(value, Function(p) p.LoginPassword) Then Return
            If SilaCloudRuntime.IsOnlineBinding Then Throw New InvalidOperationException("إعدادات الأونلاين تُدار من شاشة الربط.")
            My.Settings.pas_sa = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other connection properties, Company_db ignores the local snapshot and has no
    ''' echo check.
    ''' </summary>
    Public Shared Property Company_db() As String
        Get
            If SilaCloudRuntime.IsOnline Then Return SilaCloudRuntime.Profile.RegistryDatabase
            Return My.Settings.Company_db
        End Get
        Set(ByVal value As String)
            If SilaCloudRuntime.IsOnlineBinding Then Throw New InvalidOperationException("إعدادات الأونلاين تُدار من شاشة الربط.")
            My.Settings.Company_db = value
        End Set
    End Property

    ' ==========================================================
    ' إعدادات الشركة النشطة (تُختار بعد الدخول)
    ' ==========================================================
    Public Shared Property Database() As String
        Get
            Dim lc = System.Threading.Volatile.Read(_localCopy)
            If lc IsNot Nothing Then Return lc.Database
            ' Online, the active company comes from SelectedDatabase, not from the profile.
            If SilaCloudRuntime.IsOnline Then Return SilaCloudRuntime.SelectedDatabase
            Return My.Settings.Database
        End Get
        Set(ByVal value As String)
            If IsLocalEcho(value, Function(p) p.Database) Then Return
            If SilaCloudRuntime.IsOnlineBinding Then Throw New InvalidOperationException("لا يُسمح بتغيير اتصال الشركة أثناء الجلسة.")
            My.Settings.Database = value
        End Set
    End Property

    Public Shared Property CnDataBase() As String
        Get
            Dim lc = System.Threading.Volatile.Read(_localCopy)
            ' The snapshot connection string is built with a 300-second value and then passed
            ' through ForConnection, as the desktop value is. The online path returns its string
            ' without ForConnection.
            If lc IsNot Nothing Then Return VelratoDocumentClassificationRuntime.ForConnection(lc.ConnectionString(300))
            If SilaCloudRuntime.IsOnline Then Return SilaCloudRuntime.ConnectionString(SilaCloudRuntime.SelectedDatabase)
            Return VelratoDocumentClassificationRuntime.ForConnection(My.Settings.CnDataBase)
        End Get
        Set(ByVal value As String)
            ' The setter ignores both the ForConnection form and the raw snapshot form, so writing
            ' back what the getter returned, or the unwrapped string, never reaches the online
            ' check or My.Settings.
            If IsLocalEcho(value, Function(p) VelratoDocumentClassificationRuntime.ForConnection(p.ConnectionString(300))) Then Return
            If IsLocalEcho(value, Function(p) p.ConnectionString(300)) Then Return
            If SilaCloudRuntime.IsOnlineBinding Then Throw New InvalidOperationException("لا يُسمح بتغيير اتصال الشركة أثناء الجلسة.")
            My.Settings.CnDataBase = value
        End Set
    End Property

    Public Shared Property CnServer() As String
        Get
            ' CnServer and serverCn both resolve online to the registry database connection string
            ' and never consult the local snapshot.
            If SilaCloudRuntime.IsOnline Then Return SilaCloudRuntime.ConnectionString(SilaCloudRuntime.Profile.RegistryDatabase)
            Return My.Settings.CnServer
        End Get
        Set(ByVal value As String)
            If SilaCloudRuntime.IsOnlineBinding Then Throw New InvalidOperationException("لا يُسمح بتغيير اتصال الشركة أثناء الجلسة.")
            My.Settings.CnServer = value
        End Set
    End Property

    Public Shared Property serverCn() As String
        Get
            If SilaCloudRuntime.IsOnline Then Return SilaCloudRuntime.ConnectionString(SilaCloudRuntime.Profile.RegistryDatabase)
            Return My.Settings.serverCn
        End Get
        Set(ByVal value As String)
            If SilaCloudRuntime.IsOnlineBinding Then Throw New InvalidOperationException("لا يُسمح بتغيير اتصال الشركة أثناء الجلسة.")
            My.Settings.serverCn = value
        End Set
    End Property
End Class
