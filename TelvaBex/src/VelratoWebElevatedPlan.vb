''' <summary>الخطوات المطلوبة من سكربت صلاحية المسؤول: تثبيت الخادم، وتشغيله، وربط الشركة، والرابط الآمن،
''' والرابط الموحد. تُنفَّذ كلها بعد موافقة واحدة.</summary>
Public NotInheritable Class VelratoWebElevatedPlan

    ' أسماء الخطوات كما يكتبها السكربت في ملف النتيجة.
    Public Const StepInstall As String = "install"
    ''' <summary>
    ''' These must match the names the script writes. ParseResult accepts only lowercase letters.
    ''' </summary>
    Public Const StepServices As String = "services"
    Public Const StepProvision As String = "provision"
    Public Const StepTls As String = "tls"
    Public Const StepTunnel As String = "tunnel"

    Public Property InstallServer() As Boolean
    Public Property StartServer() As Boolean
    Public Property ProvisionCompany() As Boolean
    Public Property TlsHost() As String = ""

    ''' <summary>مضيف الرابط الموحد داخل الشركة وخارجها (فارغ حين لا يُراد).</summary>
    Public Property TunnelHost() As String = ""

    ''' <summary>مسار ملف يحمل رمز النفق، يُمرَّر إلى السكربت بدل الرمز نفسه، ويُتخلَّص منه بعد التشغيل.</summary>
    Public Property TunnelTokenFile() As String = ""

    ''' <summary>صح حين لا توجد خطوة مطلوبة.</summary>
    Public ReadOnly Property IsEmpty() As Boolean
        Get
            ' TunnelTokenFile alone does not make the plan non-empty.
            Return Not InstallServer AndAlso Not StartServer AndAlso Not ProvisionCompany AndAlso
                   String.IsNullOrWhiteSpace(TlsHost) AndAlso String.IsNullOrWhiteSpace(TunnelHost)
        End Get
    End Property

    ''' <summary>يُرجع وصفاً مقروءاً للخطوات التي سيُطلب إذن المسؤول لها.</summary>
    Public Function Captions() As String
        Dim parts As New List(Of String)
        If InstallServer Then parts.Add("تثبيت الخادم")
        If StartServer Then parts.Add("تشغيله")
        If ProvisionCompany Then parts.Add("ربط الشركة")
        If Not String.IsNullOrWhiteSpace(TlsHost) Then parts.Add("إعداد الرابط الآمن")
        If Not String.IsNullOrWhiteSpace(TunnelHost) Then parts.Add("تفعيل الرابط الموحد داخل الشركة وخارجها")
        ' With no steps requested, this returns an empty string.
        Return String.Join("، ", parts)
    End Function

End Class
