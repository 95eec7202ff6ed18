Option Strict On
Option Explicit On

''' <summary>Fixed timeouts, attempts and limits of the local engine, in one place.</summary>
Friend NotInheritable Class VelratoLocalEngineOptions
    ''' <summary>Per-command timeout for the setup tool's own commands.</summary>
    Public Property ToolTimeoutMilliseconds As Integer = 90000
    ''' <summary>Connect timeout of the setup's probe connection.</summary>
    Public Property ProbeConnectTimeoutSeconds As Integer = 3
    ''' <summary>Connect timeout for every engine connection.</summary>
    Public Property ConnectTimeoutSeconds As Integer = 30
    ''' <summary>Command timeout for every one-shot query.</summary>
    Public Property CommandTimeoutSeconds As Integer = 30
    ''' <summary>Total connection attempts.</summary>
    Public Property ConnectAttempts As Integer = 4
    ''' <summary>Fixed pause between connection attempts.</summary>
    Public Property RetryDelayMilliseconds As Integer = 3000
    ''' <summary>Deadline of the install wait.</summary>
    Public Property InstallTimeoutMilliseconds As Integer = 1200000
    ''' <summary>
    ''' Number of download tries; unlike connection attempts, no delay setting is paired with
    ''' it.
    ''' </summary>
    Public Property DownloadAttempts As Integer = 3
    ''' <summary>The engine's named instance.</summary>
    Public Property InstanceName As String = "VelratoReference"
    ''' <summary>Largest accepted package size.</summary>
    Public Property MaxPackageBytes As Long = 200L * 1024 * 1024
    ''' <summary>Root folder override (empty = the default).</summary>
    Public Property RootFolder As String = ""
    ''' <summary>Descriptor source override (empty = the built-in default).</summary>
    Public Property DescriptorUrl As String = ""
    ''' <summary>The built-in descriptor JSON text.</summary>
    Public Property EmbeddedDescriptor As String
End Class

''' <summary>The swappable seams of the component; every operation takes
''' them as an argument.</summary>
Friend NotInheritable Class VelratoLocalEngineSeams
    ''' <summary>
    ''' Every seam is Nothing on a new instance. CreateReal fills all seven, and a hand-built
    ''' set must fill each seam its operations call.
    ''' </summary>
    Public Property Registry As ILocalEngineRegistry
    Public Property Host As ILocalEngineHost
    Public Property Runner As ILocalEngineRunner
    Public Property Probe As ILocalEngineSqlProbe
    Public Property Downloader As ILocalEngineDownloader
    Public Property Signature As ILocalEngineSignatureVerifier
    Public Property MsiInspector As ILocalEngineMsiInspector
    ''' <summary>
    ''' Each seam set gets its own options with the defaults, so changing one set's values
    ''' leaves other sets untouched.
    ''' </summary>
    Public Property Options As New VelratoLocalEngineOptions

    ''' <summary>The real seam set.</summary>
    Public Shared Function CreateReal() As VelratoLocalEngineSeams
        ' Builds fresh helpers on every call and leaves Options at its defaults; callers
        ' override values on the returned set.
        Return New VelratoLocalEngineSeams With {
            .Registry = New LocalEngineRealRegistry(),
            .Host = New LocalEngineRealHost(),
            .Runner = New LocalEngineRealRunner(),
            .Probe = New LocalEngineRealSqlProbe(),
            .Downloader = New LocalEngineRealDownloader(),
            .Signature = New LocalEngineRealSignatureVerifier(),
            .MsiInspector = New LocalEngineRealMsiInspector()
        }
    End Function
End Class

''' <summary>The fixed code to plain-words table shown to the user.</summary>
Friend NotInheritable Class VelratoLocalEngineText
    ''' <summary>
    ''' The private constructor means this class only holds the shared lookup and is never
    ''' instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' exitCode appears only in the ToolFailed text. It is formatted with the invariant culture
    ''' so the number reads the same under any user locale.
    ''' </summary>
    Public Shared Function ForCode(code As SilaLocalEngineCode, Optional exitCode As Integer = 0) As String
        Select Case code
            Case SilaLocalEngineCode.Ok : Return "مكوّن قاعدة البيانات المحلية جاهز."
            Case SilaLocalEngineCode.Cancelled : Return "أُلغيت العملية؛ لم يتغير شيء."
            Case SilaLocalEngineCode.NotInstalled : Return "مكوّن قاعدة البيانات المحلية غير مثبت على هذا الجهاز."
            Case SilaLocalEngineCode.ToolMissing : Return "تثبيت مكوّن قاعدة البيانات المحلية ناقص. أعد تثبيته من «تفعيل المرجع»."
            Case SilaLocalEngineCode.ToolFailed : Return "تعذر على مكوّن قاعدة البيانات المحلية تنفيذ الأمر (الرمز " & exitCode.ToString(Globalization.CultureInfo.InvariantCulture) & "). أعد المحاولة بعد دقيقة."
            Case SilaLocalEngineCode.ToolTimeout : Return "تأخر مكوّن قاعدة البيانات المحلية فأُوقف الأمر. أعد المحاولة بعد دقيقة."
            Case SilaLocalEngineCode.ConnectFailed : Return "تعذر الاتصال بـمكوّن قاعدة البيانات المحلية. أعد المحاولة بعد دقيقة."
            Case SilaLocalEngineCode.VerifyFailed : Return "لم ينجح فحص مكوّن قاعدة البيانات المحلية، فلم يُستعمل. تواصل مع دعم alronor."
            Case SilaLocalEngineCode.NotStarted : Return "لم يبدأ مكوّن قاعدة البيانات المحلية. أعد المحاولة بعد دقيقة أو أعد تشغيل الجهاز."
            Case SilaLocalEngineCode.RefusedName : Return "رُفض الطلب: يُحذف مرجع alronor وحده، ولم يُمس غيره."
            ' Any code without a case, including values added to the enum later, shows this
            ' generic text, which also tells the user nothing changed.
            Case Else : Return "حدث خطأ غير متوقع في مكوّن قاعدة البيانات المحلية؛ لم يتغير شيء."
        End Select
    End Function
End Class
