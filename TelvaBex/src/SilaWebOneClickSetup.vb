''' <summary>
''' Plain data classes describe a one-click setup run. Each step carries a caption, a state string
''' and an optional detail, and these are rendered as one display line. The outcome gathers the
''' steps together with several flags, a countdown and an action string. Two shared functions turn
''' that action into a button caption and a hover hint. Answer, link and tunnel hold only settable
''' values, with no logic of their own.
''' </summary>
Public NotInheritable Class SilaWebOneClickStep
    Public Const Running As String = "running"
    Public Const Done As String = "done"
    Public Const Failed As String = "failed"
    Public Const Warning As String = "warning"

    Public Property Caption As String = ""
    Public Property State As String = Running
    Public Property Detail As String = ""

    ''' <summary>
    ''' The line is the caption, a dash, the status label, and then the detail when there is one.
    ''' For example, Caption "DB" with State Done and an empty Detail gives "DB — تم". Any State
    ''' other than Done, Failed or Warning shows the in-progress label, including Running and any
    ''' unrecognised string.
    ''' </summary>
    Public ReadOnly Property Line As String
        Get
            Dim statusText As String
            Select Case State
                Case Done : statusText = "تم"
                Case Failed : statusText = "تعذّر"
                Case Warning : statusText = "لم يكتمل"
                Case Else : statusText = "جارٍ…"
            End Select
            ' The detail is appended with ": " only when it is neither null nor whitespace, so
            ' blank details leave no trailing colon.
            Return Caption & " — " & statusText & If(String.IsNullOrWhiteSpace(Detail), "", ": " & Detail)
        End Get
    End Property
End Class

Public NotInheritable Class SilaWebOneClickAnswer
    Public Property Ok As Boolean
    Public Property Message As String = ""
    Public Property Code As String = ""
    Public Property NeedsUser As Boolean
End Class

Public NotInheritable Class SilaWebOneClickLink
    Public Property Host As String = ""
    Public Property Url As String = ""
    Public Property Configured As Boolean
    Public Property Verified As Boolean
    Public Property Usable As Boolean
    Public Property Expired As Boolean
    Public Property RetryScheduled As Boolean
    Public Property PendingNote As String = ""
    Public Property Tunnel As Boolean
    Public Property TunnelPending As Boolean
End Class

Public NotInheritable Class SilaWebOneClickTunnel
    Public Property Host As String = ""
    Public Property TokenFile As String = ""
End Class

Public NotInheritable Class SilaWebOneClickOutcome
    Public Property Running As Boolean

    ''' <summary>رابط سيلا ويب ليفتحه العميل إن تمّ.</summary>
    Private _url As String = ""
    Public Property Url As String
        Get
            Return _url
        End Get
        Set(value As String)
            ' The value kept is whatever SilaWebAppUrl.ForUser returns for the assigned text, so
            ' reading Url back may not equal what was set.
            _url = SilaWebAppUrl.ForUser(value)
        End Set
    End Property

    Public Property Secure As Boolean

    Public Property Message As String = ""

    ''' <summary>
    ''' Steps starts as an empty list, so callers can add to it without creating it first.
    ''' </summary>
    Public Property Steps As New List(Of SilaWebOneClickStep)

    ''' <summary>تلزم مرحلة بإذن المسؤول فيُطلب مرة واحدة بعدها.</summary>
    Public Property NeedsUser As Boolean

    Public Property OtherDevice As Boolean

    ''' <summary>الخطوة التالية عند انقطاع عابر، لتُعرَض أثناء العد التنازلي.</summary>
    Public Property Pending As String = ""

    ''' <summary>أُلغي في فترة الانتظار.</summary>
    Public Property Cancelled As Boolean

    ''' <summary>الثواني المتبقية للتلقائية، وصفر حين تبدأ التشغيلة.</summary>
    Public Property Countdown As Integer

    ''' <summary>ما الذي تفعله هذه التشغيلة التلقائية، لاختيار شعارها.</summary>
    Public Property Action As String = ActionRun

    Public Const ActionRun As String = "run"           ' تشغيل البرنامج (الشعار الافتراضي)
    Public Const ActionRepair As String = "repair"     ' إصلاح وتشغيل عند الضغط يدوياً
    Public Const ActionTunnel As String = "tunnel"     ' إكمال الرابط الموحد

    ''' <summary>
    ''' Any action other than repair or tunnel gets the run caption, including an empty string or
    ''' Nothing. This matches the run default of Action.
    ''' </summary>
    Public Shared Function ButtonCaption(action As String) As String
        Select Case action
            Case ActionRepair : Return "إصلاح وتشغيل"
            Case ActionTunnel : Return "إكمال الرابط الموحد"
            Case Else : Return "تشغيل سيلا ويب"
        End Select
    End Function

    ''' <summary>
    ''' The fallback works as in ButtonCaption: an unrecognised action gets the run hint, which
    ''' describes full database, server and link setup.
    ''' </summary>
    Public Shared Function ButtonHint(action As String) As String
        Select Case action
            Case ActionRepair
                Return "إصلاح سيلا ويب على هذا الجهاز وتشغيله: يصلح ما تعطل من الخادم والربط ويتأكد أن الرابط يعمل (يطلب ويندوز إذن المسؤول مرة واحدة إن لزم)"
            Case ActionTunnel
                Return "إكمال الرابط الموحد الذي جهّزه سيلا ليعمل داخل الشركة وخارجها (يطلب ويندوز إذن المسؤول مرة واحدة)"
            Case Else
                Return "تشغيل سيلا ويب لهذه الشركة بضغطة واحدة: يجهّز قاعدة البيانات ويفعّلها، وعلى الجهاز الرئيسي ينزّل الخادم ويثبّته ويربطه ويجهّز الرابط الآمن"
        End Select
    End Function
End Class
