''' <summary>
''' وضع الاستعلام والتقارير — حالة لا تُلغى بعد دخول ناجح خلال العملية.
''' </summary>
Public NotInheritable Class SilaReferenceMode

    ''' <summary>
    ''' النصوص الثابتة للإشعارات.
    ''' </summary>
    Public Const DocumentRefusedLine As String = "فتح هذا المستند متاح عند الاتصال."
    Public Const ActionRefusedLine As String = "هذا الإجراء متاح عند الاتصال."

    ''' <summary>عنوان كل إشعار.</summary>
    Public Const NoticeCaption As String = "الاستعلام والتقارير"

    ''' <summary>نص الإشعار عندما لا تتوفر إجابات الترخيص بعد.</summary>
    Public Const SignInOnceLine As String = "اتصل بالإنترنت وافتح البرنامج مرة لتُتاح التقارير هنا."

    ''' <summary>قناة الإشعار الهادئ؛ الافتراضي ShowNotice.</summary>
    Public Shared Notice As Action(Of String) = AddressOf ShowNotice

    Private Shared _active As Boolean
    Private Shared _asOfUtc As DateTime
    Private Shared _companyKey As String = String.Empty
    Private Shared _companyName As String = String.Empty
    Private Shared _businessId As Guid
    Private Shared _associationId As Guid
    Private Shared _guardHits As Integer
    Private Shared ReadOnly Gate As New Object()

    ' إجابات الترخيص المخزنة؛ Nothing = لم تُملأ بعد.
    Private Shared _answers As Dictionary(Of String, Boolean)

    ' ما سُئل عنه من تراخيص خلال هذه الجلسة.
    Private Shared ReadOnly _askedTags As New HashSet(Of String)(StringComparer.Ordinal)

    Private Sub New()
    End Sub

    Friend Shared Function AskedTags() As String()
        SyncLock _askedTags
            ' Returns a copy taken under the same lock as Add, so callers never enumerate the
            ' live set.
            Return _askedTags.ToArray()
        End SyncLock
    End Function

    ''' <summary>
    ''' يضبط قاموس إجابات الترخيص ويربط GlobalVariables.ReferenceLicenceAnswer به.
    ''' يتطلب أن يكون الوضع مفعّلاً.
    ''' </summary>
    Friend Shared Sub UseLicenceAnswers(answers As Dictionary(Of String, Boolean))
        ' Activate must succeed before answers are accepted.
        If Not _active Then Throw New InvalidOperationException("reference mode is off")
        _answers = answers
        GlobalVariables.ReferenceLicenceAnswer = AddressOf LicenceAnswer
    End Sub

    ' يُعيد الإجابة المخزنة، أو Nothing إذا لم تُملأ الإجابات أو لم يوجد السؤال فيها.
    ' كل سؤال يُسجَّل في _askedTags.
    Private Shared Function LicenceAnswer(tag As String) As Boolean?
        Dim tagText As String = (If(tag, String.Empty)).Trim()
        SyncLock _askedTags
            ' Every tag is recorded, even when no answer exists, so AskedTags shows what
            ' callers needed.
            _askedTags.Add(tagText)
        End SyncLock
        ' Read the field once into a local so a concurrent UseLicenceAnswers cannot swap the
        ' dictionary between the null check and the lookup.
        Dim answers = _answers
        Dim answer As Boolean
        ' Nothing means "no answer yet" and is different from False; a null tag becomes the
        ' empty string, and lookup is ordinal after Trim, so case matters.
        If answers IsNot Nothing AndAlso answers.TryGetValue(tagText, answer) Then Return answer
        Return Nothing
    End Function

    Public Shared ReadOnly Property Active As Boolean
        Get
            Return _active
        End Get
    End Property

    ' الوضع مفعّل ولم تتوفر إجابات الترخيص بعد.
    Public Shared ReadOnly Property NeedsOnlineSignIn As Boolean
        Get
            Return _active AndAlso _answers Is Nothing
        End Get
    End Property

    Public Shared ReadOnly Property AsOfUtc As DateTime
        Get
            Return _asOfUtc
        End Get
    End Property

    Public Shared ReadOnly Property CompanyKey As String
        Get
            Return _companyKey
        End Get
    End Property

    Public Shared ReadOnly Property CompanyName As String
        Get
            Return _companyName
        End Get
    End Property

    ''' <summary>عدد الإجراءات المرفوضة خلال هذه الجلسة.</summary>
    Public Shared ReadOnly Property GuardHits As Integer
        Get
            Return Threading.Thread.VolatileRead(_guardHits)
        End Get
    End Property

    Private Shared Sub ShowNotice(line As String)
        Call VelratoOfflineDialogs.NoticeOne(Nothing, NoticeCaption, line, VelratoOfflineDialogs.DialogIcon.Information)
    End Sub

    ''' <summary>يفعّل الوضع مرة واحدة؛ يُعيد False إذا كان مفعّلاً من قبل.</summary>
    ''' <remarks>يحفظ وقت التفعيل بتوقيت UTC والمشترك والمنشأة.</remarks>
    Friend Shared Function Activate(asOfUtc As DateTime, companyKey As String, companyName As String,
                                    businessId As Guid, associationId As Guid) As Boolean
        SyncLock Gate
            ' A second call keeps the first company and time and returns False; only Deactivate,
            ' after an entry that was refused, turns the mode off again.
            If _active Then Return False
            ' SpecifyKind only relabels the value as UTC and does not convert it, so callers
            ' must already pass a UTC time.
            _asOfUtc = DateTime.SpecifyKind(asOfUtc, DateTimeKind.Utc)
            _companyKey = If(companyKey, String.Empty)
            _companyName = If(companyName, String.Empty)
            _businessId = businessId
            _associationId = associationId
            _active = True
            Return True
        End SyncLock
    End Function

    ''' <summary>يُلغي تفعيلاً رُفض دخوله بعده، فتصح إعادة المحاولة.</summary>
    Friend Shared Sub Deactivate()
        SyncLock Gate
            _active = False
        End SyncLock
    End Sub

    ''' <summary>حارس التنقل: في وضع الاستعلام والتقارير، كل شاشة غير مسموحة في <see cref="SilaReferenceReports"/>
    ''' مرفوضة، مع إشعار.
    ''' </summary>
    Friend Shared Function RefuseScreen(form As Windows.Forms.Form) As Boolean
        If Not _active Then Return False
        ' A null form is refused, and so is any form whose runtime type is not allowed.
        If form IsNot Nothing AndAlso SilaReferenceReports.IsAllowedForm(form.GetType()) Then Return False
        ' Copy Notice first so setting it to Nothing elsewhere cannot cause a null call.
        Dim notice = SilaReferenceMode.Notice
        If notice IsNot Nothing Then notice(SilaReferenceMode.DocumentRefusedLine)
        Return True
    End Function

    ''' <summary>هل هذه السلسلة من الأخطاء (الداخلية أيضًا) ترجع إلى حارس القراءة فقط في قاعدة البيانات؟</summary>
    Public Shared Function IsGuardError(ex As Exception) As Boolean
        Dim head = ex
        While head IsNot Nothing
            Dim sql = TryCast(head, SqlClient.SqlException)
            If sql IsNot Nothing Then
                For Each err As SqlClient.SqlError In sql.Errors
                    ' Any SqlError with this number, in any exception along the InnerException
                    ' chain, counts as a guard refusal.
                    If err.Number = 50731 Then Return True
                Next
            End If
            head = head.InnerException
        End While
        Return False
    End Function

    ''' <summary>يزيد عدد الإجراءات المرفوضة ويعرض إشعار الإجراء غير المتاح.</summary>
    Friend Shared Sub ReportGuardHit()
        ' Interlocked keeps the count exact when refusals come from several threads, and
        ' GuardHits reads it with VolatileRead.
        Threading.Interlocked.Increment(_guardHits)
        Dim notice = SilaReferenceMode.Notice
        If notice IsNot Nothing Then notice(SilaReferenceMode.ActionRefusedLine)
    End Sub

End Class
