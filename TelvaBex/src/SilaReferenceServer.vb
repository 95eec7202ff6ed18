Imports System.Data.SqlClient
Imports System.Runtime.InteropServices

''' <summary>وصف نتيجة عملية إدارة المعرفة.</summary>
Public NotInheritable Class SilaReferenceManagerResult

    ''' <summary>كود النتيجة.</summary>
    Public Property Code As SilaReferenceManagerCode = SilaReferenceManagerCode.Ok

    ''' <summary>رسالة مقروءة للمستخدم.</summary>
    Public Property Message As String = String.Empty

    ''' <summary>تفاصيل فنية.</summary>
    Public Property Detail As String = String.Empty

    ''' <summary>صحيح إذا احتاجت العملية تنصيبا للمحرك.</summary>
    Public Property NeedsInstall As Boolean

    ''' <summary>ميجابايت المنصّب لو تم التنصيب.</summary>
    Public Property InstallMegabytes As Long

    ''' <summary>تقدير حجم الحزمة بالميجابايت.</summary>
    Public Property EstimatedMegabytes As Long

    ''' <summary>المساحة اللازمة بالميجابايت.</summary>
    Public Property NeededMegabytes As Long

    ''' <summary>المساحة الحرة بالميجابايت.</summary>
    Public Property FreeMegabytes As Long

    ''' <summary>اسم نسخة المحرك المستخدمة.</summary>
    Public Property UseInstance As String = String.Empty

    ''' <summary>تاريخ المعرفة المعروضة UTC.</summary>
    Public Property AsOfUtc As DateTime?

    ''' <summary>صحيح إذا عُرضت بيانات احتياطية من مجلد.</summary>
    Public Property FolderFallback As Boolean

    ''' <summary>زمن التنفيذ بالثواني.</summary>
    Public Property Seconds As Double

    ''' <summary>نتيجة عملية التحديث إن وُجدت.</summary>
    Public Property Refresh As VelratoReferenceRefreshResult

    ''' <summary>صحيح إذا نجحت العملية.</summary>
    Public ReadOnly Property Ok As Boolean
        Get
            ' Success depends only on Code, so Message and Detail may still hold text when Ok
            ' is True.
            Return Code = SilaReferenceManagerCode.Ok
        End Get
    End Property

End Class

''' <summary>خيارات تفعيل المعرفة المرجعية.</summary>
Public NotInheritable Class SilaReferenceEnableOptions

    ''' <summary>صحيح لتفعيل مرفقات المعرفة أيضا.</summary>
    Public Property Attachments As Boolean

    ''' <summary>موافقة التنصيب إن طُلب.</summary>
    Public Property AcceptInstall As Boolean

    ''' <summary>اسم نسخة محرك المعرفة.</summary>
    Public Property UseInstance As String = String.Empty

End Class

''' <summary>تقدم عملية إدارة المعرفة.</summary>
Public NotInheritable Class SilaReferenceManagerProgress

    ''' <summary>المرحلة الحالية.</summary>
    Public Property Phase As String = String.Empty

    ''' <summary>الجداول المكتملة.</summary>
    Public Property TablesDone As Integer

    ''' <summary>إجمالي الجداول.</summary>
    Public Property TablesTotal As Integer

    ''' <summary>تقدير المتبقي بالثواني (-1 إذا غير معروف).</summary>
    Public Property EstimatedRemainingSeconds As Double = -1

    ''' <summary>سطر عام للعرض.</summary>
    Public Property Line As String = String.Empty

End Class

''' <summary>وصف حالة المعرفة المرجعية.</summary>
Public NotInheritable Class SilaReferenceState

    ''' <summary>نوع الحالة.</summary>
    Public Property Kind As SilaReferenceStateKind = SilaReferenceStateKind.NotEnabled

    ''' <summary>صحيح إذا كانت هناك عملية تجري حاليا على هذا الجهاز.</summary>
    Public Property Busy As Boolean

    ''' <summary>نوع العملية الجارية (فارغ إذا لا شيء).</summary>
    Public Property JobKind As String = String.Empty

    ''' <summary>مرحلة العملية الجارية.</summary>
    Public Property Phase As String = String.Empty

    ''' <summary>تاريخ المعرفة المعروضة UTC.</summary>
    Public Property AsOfUtc As DateTime?

    ''' <summary>آخر تحديث UTC.</summary>
    Public Property LastRefreshUtc As DateTime?

    ''' <summary>الحجم بالميجابايت (-1 إذا غير معروف).</summary>
    Public Property SizeMegabytes As Long = -1

    ''' <summary>عدد الجداول.</summary>
    Public Property Tables As Integer

    ''' <summary>صحيح إذا فيه مرفقات.</summary>
    Public Property Attachments As Boolean

    ''' <summary>ملاحظة للعرض.</summary>
    Public Property Note As String = String.Empty

    ''' <summary>آخر تقدم (عملية جارية أو نتيجة أخيرة).</summary>
    Public Property Progress As SilaReferenceManagerProgress

End Class

''' <summary>غلاف بيئة المعرفة المرجعية: يجمع بوابات المحرك المحلي، وأعضاؤه قابلة للتجاوز.</summary>
Public Class SilaReferenceEnvironment

    ''' <summary>بوابات المحرك.</summary>
    Friend ReadOnly Engine As VelratoLocalEngineSeams

    ''' <summary>قاعدة تخصيص نسخة المهمة للمستخدمين.</summary>
    Private _policy As VelratoReferencePolicy

    ''' <summary>نسخة جاهزة بالبوابات الحقيقية.</summary>
    Public Sub New()

        Engine = VelratoLocalEngineSeams.CreateReal()

    End Sub

    ''' <summary>نسخة باسم نسخة محرك ومجلد جذر محددين.</summary>
    Protected Sub New(ByVal instanceName As String, ByVal rootFolder As String)

        ' These assignments run after CreateReal, so they override its instance name and root
        ' folder. The public constructor keeps the CreateReal values.
        Engine = VelratoLocalEngineSeams.CreateReal()
        Engine.Options.InstanceName = instanceName
        Engine.Options.RootFolder = rootFolder

    End Sub

    ''' <summary>المسار الاحتياطي المحلي للمعرفة على هذا الجهاز.</summary>
    ''' <returns>مسار مجلد المعرفة.</returns>
    Public Overridable Function OfflineRoot() As String

        ' The delegate is invoked on every call, so the path is not cached here.
        Return VelratoReferenceSession.OfflineRoot.Invoke()

    End Function

    ''' <summary>بصمة الجهاز.</summary>
    ''' <returns>بصمة الجهاز.</returns>
    Public Overridable Function MachineHash() As String

        Return SilaOfflineDesk.MachineHash()

    End Function

    ''' <summary>تعرف هل يملك مقدّم الطلب إدارة المعرفة على سيرفر الشركة.</summary>
    ''' <param name="companyConnectionString">سلسلة اتصال الشركة.</param>
    ''' <param name="actor">مقدّم الطلب.</param>
    ''' <returns>صحيح إذا كان مديرا، خطأ إن تعذر التحقق.</returns>
    Public Overridable Function CanManage(ByVal companyConnectionString As String, ByVal actor As Long) As Boolean

        Try
            Return New SilaWebRepository(companyConnectionString, actor).CanAdminister()
        Catch ex As Exception
            ' Any failure, including an unreachable server, reads as "not a manager", so a
            ' failed check denies management.
            Return False
        End Try

    End Function

    ''' <summary>تعرف هل سيرفر الشركة على هذا الجهاز.</summary>
    ''' <param name="companyDataSource">سيرفر الشركة.</param>
    ''' <param name="sourceMachineName">جهاز التجهيز.</param>
    ''' <returns>صحيح إذا كان السيرفر على هذا الجهاز.</returns>
    Public Overridable Function IsCompanyServerHere(ByVal companyDataSource As String, ByVal sourceMachineName As String) As Boolean

        'جهاز التجهيز هو هذا الجهاز.
        If Not String.IsNullOrWhiteSpace(sourceMachineName) AndAlso
           String.Equals(sourceMachineName.Trim(), Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then
            ' A matching source machine returns True without looking at the data source at
            ' all.
            Return True
        End If

        'السيرفر على هذا الجهاز: عنوان الاستضافة هنا نقطة/المكنة/محلّي.
        Dim param As String = (If(companyDataSource, String.Empty)).Trim()
        ' Only the "tcp:" and "np:" prefixes are stripped; any other protocol prefix stays in
        ' the host and matches no local name. For example, "tcp:.\SQL,1433" becomes
        ' ".\SQL,1433" and ends as ".".
        If param.StartsWith("tcp:", StringComparison.OrdinalIgnoreCase) OrElse param.StartsWith("np:", StringComparison.OrdinalIgnoreCase) Then
            ' The prefix check above guarantees a colon, so this cuts at the first one, the
            ' end of the protocol prefix.
            param = param.Substring(param.IndexOf(":"c) + 1)
        End If
        Dim host As String = param
        ' The host is cut at the backslash before the comma, so both "host\instance,1433" and
        ' "host,1433" reduce to "host". "(localdb)\name" reduces to "(localdb)".
        Dim slash As Integer = host.IndexOf("\"c)
        If slash >= 0 Then host = host.Substring(0, slash)
        Dim comma As Integer = host.IndexOf(","c)
        If comma >= 0 Then host = host.Substring(0, comma)

        host = host.Trim()
        ' The bare machine name counts as local too, so "MACHINE\instance" on this computer is
        ' treated as here.
        Return host = "." OrElse host.Equals("(local)", StringComparison.OrdinalIgnoreCase) OrElse
               host.Equals("localhost", StringComparison.OrdinalIgnoreCase) OrElse host = "127.0.0.1" OrElse
               host = "::1" OrElse host.Equals("(localdb)", StringComparison.OrdinalIgnoreCase) OrElse
               host.Equals(Environment.MachineName, StringComparison.OrdinalIgnoreCase)

    End Function

    ''' <summary>المساحة الحرة بالميجابايت في قرص مجلد.</summary>
    ''' <param name="folder">المجلد.</param>
    ''' <returns>ميجابايت، سالب إن تعذر.</returns>
    Public Overridable Function FreeMegabytes(ByVal folder As String) As Long

        Try
            ' Two integer divisions round down to whole megabytes, so 5,368,709,120 bytes
            ' gives 5120. GetFullPath resolves a relative folder against the current
            ' directory. A UNC root, a null path or an invalid path throws, which ends in the
            ' catch below.
            Return New IO.DriveInfo(IO.Path.GetPathRoot(IO.Path.GetFullPath(folder))).AvailableFreeSpace \ 1024 \ 1024
        Catch ex As Exception
            ' Negative means unknown, not zero free space. Callers must check for it before
            ' comparing against a needed size.
            Return -1
        End Try

    End Function

    ''' <summary>مجلد البيانات الافتراضي لنسخة السيرفر، يُقرأ من السيرفر نفسه.</summary>
    ''' <param name="instanceName">النسخة.</param>
    ''' <returns>المجلد، فارغ إن لم يُعرف.</returns>
    Public Overridable Function InstanceDataFolder(ByVal instanceName As String) As String

        ' The default instance is addressed as "." and not ".\MSSQLSERVER". Pooling is off so
        ' the connection is fully closed after this single query. Integrated security runs the
        ' query as the Windows account of this process.
        Dim builder As New SqlClient.SqlConnectionStringBuilder _
        With {.DataSource = If(String.Equals(instanceName, "MSSQLSERVER", StringComparison.OrdinalIgnoreCase),
                               ".", ".\" & instanceName),
              .InitialCatalog = "master", .IntegratedSecurity = True, .ConnectTimeout = 15,
              .Pooling = False, .ApplicationName = "SilaReference"}

        Using cn As New SqlConnection(builder.ConnectionString)

            ' Connection and query errors are not caught here and reach the caller, unlike
            ' FreeMegabytes.
            cn.Open()
            Using cmd As New SqlCommand("SELECT CAST(SERVERPROPERTY('InstanceDefaultDataPath') AS nvarchar(400))", cn)

                cmd.CommandTimeout = 15
                ' A NULL property comes back as DBNull, which Convert.ToString turns into an
                ' empty string.
                Return Convert.ToString(cmd.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture)

            End Using
        End Using

    End Function

    ''' <summary>تعرف محرك المعرفة المناسب.</summary>
    ''' <param name="companyDataSource">سيرفر الشركة.</param>
    ''' <param name="token">إيقاف.</param>
    ''' <returns>النسخة المختارة.</returns>
    Public Overridable Function Resolve(ByVal companyDataSource As String, ByVal token As Threading.CancellationToken) As VelratoLocalEngineResolution

        Return VelratoReferenceLocalEngine.ResolveCore(Engine, companyDataSource, token)

    End Function

    ''' <summary>خطة تنصيب المحرك.</summary>
    ''' <returns>الخطة.</returns>
    Public Overridable Function InstallPlan() As VelratoLocalEnginePlan

        Dim package As VelratoLocalDbPackage = VelratoReferenceLocalEngineInstaller.PlannedPackage(Engine)
        ' When no package is planned, the plan carries only Published = False, and its size
        ' and version stay at their defaults.
        If package Is Nothing Then Return New VelratoLocalEnginePlan() With {.Published = False}

        Return New VelratoLocalEnginePlan() With {.Published = True, .SizeBytes = package.SizeBytes,
                                               .LocalDbVersion = package.LocalDbVersion}

    End Function

    ''' <summary>تنفيذ تنصيب المحرك.</summary>
    ''' <param name="progress">تقدّم.</param>
    ''' <param name="token">إيقاف.</param>
    ''' <returns>نتيجة التنصيب.</returns>
    Public Overridable Function Install(ByVal progress As Action(Of String), ByVal token As Threading.CancellationToken) As VelratoLocalEngineInstallResult

        Return VelratoReferenceLocalEngineInstaller.InstallCore(Engine, progress, String.Empty, token)

    End Function

    ''' <summary>ضمان وجود نسخة المحرك.</summary>
    ''' <param name="token">إيقاف.</param>
    ''' <returns>النتيجة.</returns>
    Public Overridable Function EnsureInstance(ByVal token As Threading.CancellationToken) As VelratoLocalEngineInstanceResult

        Return VelratoReferenceLocalEngine.EnsureCore(Engine, token)

    End Function

    ''' <summary>إزالة نسخة المحرك.</summary>
    ''' <param name="token">إيقاف.</param>
    ''' <returns>النتيجة.</returns>
    Public Overridable Function RemoveInstance(ByVal token As Threading.CancellationToken) As VelratoLocalEngineResult

        ' This uses the overridable InstanceName, so a subclass that overrides it changes
        ' which instance is removed.
        Return VelratoReferenceLocalEngine.RemoveCore(Engine, Me.InstanceName, token)

    End Function

    ''' <summary>اسم نسخة المعرفة.</summary>
    Public Overridable ReadOnly Property InstanceName As String
        Get
            Return VelratoReferenceLocalEngine.InstanceNameOf(Engine)
        End Get
    End Property

    ''' <summary>مجلد بيانات النسخة في القرص.</summary>
    ''' <returns>المجلد.</returns>
    Public Overridable Function DatabaseFolder() As String

        Return VelratoReferenceLocalEngine.DatabaseFolder(Engine)

    End Function

    ''' <summary>قاعدة تخصيص نسخة المهمة.</summary>
    ''' <returns>القاعدة.</returns>
    Public Overridable Function Policy() As VelratoReferencePolicy

        ' The policy is loaded on the first call and reused for the life of this object. A
        ' later change to the stored policy is not seen by this instance.
        If _policy Is Nothing Then _policy = VelratoReferencePolicy.Load()
        Return _policy

    End Function

    ''' <summary>ضبط نسخة المهمة للمستخدمين (لا يفعل شيئا هنا).</summary>
    ''' <param name="options">خيارات إضافية.</param>
    Public Overridable Sub ConfigureCopy(ByVal options As SilaReferenceOptions)

    End Sub

End Class
