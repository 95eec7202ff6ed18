Imports System.Threading

''' <summary>
''' سياق تنفيذ أداة (Tool) داخل وكيل محادثة سيلا: كل البيانات المطلوبة
''' لأداة قد تحتاج SQL أو مزوداً خارجياً في مكان واحد.
''' </summary>
Public Class SilaAgentToolContext
    ''' <summary>معرّف محادثة التليغرام للمستخدم.</summary>
    Public Property ChatId As Long

    ''' <summary>جلسة المستخدم الذي سجل الدخول في هذه المحادثة.</summary>
    Public Property Session As SilaTelegramAuthSession

    ''' <summary>سياق تسجيل وتدقيق الاستعلامات المنفّذة داخل المسار.</summary>
    Public Property LogContext As SilaAiLogContext

    ''' <summary>تتبّع الموارد المستهلكة (استعلامات SQL/مزودات خارجية).</summary>
    Public Property ResourceUse As SilaAiResourceUse

    ''' <summary>رمز إلغاء لإيقاف العمليات الطويلة.</summary>
    Public Property CancellationToken As CancellationToken

    ''' <summary>نص سؤال المستخدم الأصلي لتوجيه الأدوات وتدقيقها.</summary>
    Public Property UserText As String = ""

    ''' <summary>ذاكرة المحادثة المخزّنة، إن توفّرت.</summary>
    Public Property Memory As SilaAgentConversationStore.PromptContext

    ''' <summary>سلسلة اتصال قاعدة البيانات المعتمدة حالياً.</summary>
    Public ReadOnly Property ConnectionString As String
        Get
            ' Read from SilaSqlExecutor on every access rather than stored, so it always gives the
            ' connection string in use at that moment, even if that changed after this context was
            ' created.
            Return SilaSqlExecutor.GetConnectionString()
        End Get
    End Property
End Class
