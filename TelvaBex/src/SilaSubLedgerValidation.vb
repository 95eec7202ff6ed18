''' <summary>
''' نتيجة التحقق من مجال الحساب التحليلي قبل تنفيذ أي عملية.
''' <para>الأخطاء (Errors) توقف التنفيذ؛ والتحذيرات (Warnings) لا تمنعه.</para>
''' </summary>
Public NotInheritable Class SilaSubLedgerValidation

    ''' <summary>
    ''' Each instance owns its own lists, and the read-only properties expose them directly. Callers
    ''' add messages to the lists rather than replacing them.
    ''' </summary>
    Private _Errors As New List(Of String)
    Private _Warnings As New List(Of String)

    ''' <summary>قائمة الأخطاء المانعة.</summary>
    Public ReadOnly Property Errors As List(Of String)
        Get
            Return _Errors
        End Get
    End Property

    ''' <summary>قائمة التحذيرات (لا تمنع التنفيذ).</summary>
    Public ReadOnly Property Warnings As List(Of String)
        Get
            Return _Warnings
        End Get
    End Property

    ''' <summary>عدد السجلات التحليلية المرتبطة بهذا الحساب/المجال.</summary>
    Public Property PartyCount As Integer

    ''' <summary>رقم الحساب في الشجرة العامة (للرسائل).</summary>
    Public Property TreeNum As String = ""

    ''' <summary>اسم الحساب في الشجرة العامة (للرسائل).</summary>
    Public Property TreeName As String = ""

    ''' <summary>مستوى المجال (TreeLevel).</summary>
    Public Property TreeLevel As Integer

    ''' <summary>صالح للتنفيذ إن لم توجد أي أخطاء.</summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            ' Warnings never affect validity. An instance with no errors added counts as valid.
            Return Errors.Count = 0
        End Get
    End Property

End Class
