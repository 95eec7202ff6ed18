' Holds the Arabic strings shown while enabling, refreshing and removing a local read-only
' reference copy of company data, along with shared helpers that format progress, durations, times
' and the confirmation text. The helpers read fields of SilaReferenceManagerProgress and
' SilaReferenceManagerResult. ProgressLine falls back to PhaseText and appends DurationWords. All
' numbers are formatted with the invariant culture, so digits do not depend on the machine's
' culture settings. The class holds no state, and every member is a constant or a shared function.
Imports System.Globalization

''' <summary>نصوص شاشة تفعيل المرجع وإدارته وتقدّمها باللغة العربية: تُستهلك في نافذة
''' الإدارة وشرائط اللافتة والأزرار، وتُصاغ مع <see cref="SilaReferenceManagerResult"/>
''' و<see cref="SilaReferenceManagerProgress"/> متى جاء الحكم رقميًّا، فيبقى كل نص معروضًا
''' هنا وحده.</summary>
Public NotInheritable Class SilaReferenceManagerText
    ' اسم المكوّن كما يُرى في رسائل الخطأ والشاشة.
    Public Const ComponentName As String = "مكوّن قاعدة البيانات المحلية"

    ' ثوابت رسائل معروضة (لا تتغيّر مع الحالة) — تُسمّى باسم دلالتها بدل رقم سحري مباشر.
    Public Const NotProvisioned As String = "جهّز هذا الجهاز للعمل دون اتصال أولًا، ثم فعّل المرجع."
    Public Const DeviceStopped As String = "هذا الجهاز موقوف من المدير، فلا يُفعَّل عليه المرجع. استأنفه أولًا."
    Public Const CompanyServerHere As String = "هذا الجهاز هو خادم الشركة نفسه وبياناتها كاملة عليه، فلا حاجة إلى مرجع هنا."
    Public Const StoreBusy As String = "بيانات العمل دون اتصال مفتوحة في شاشة أخرى. أغلقها ثم أعد المحاولة."
    Public Const NoRight As String = "تفعيل المرجع وإدارته للمدير فقط."
    Public Const SourceUnreachable As String = "تعذر الاتصال بقاعدة الشركة الآن. أعد المحاولة عند عودة الاتصال."
    ''' <summary>
    ''' The caller must pass two arguments: the free megabytes for {0} and the needed megabytes for
    ''' {1}. String.Format with fewer arguments throws a FormatException.
    ''' </summary>
    Public Const NotEnoughSpaceFormat As String = "المساحة الفارغة على هذا الجهاز {0} ميغابايت، والمرجع يحتاج نحو {1} ميغابايت. وفّر مساحة ثم أعد المحاولة."
    Public Const NeedsConsent As String = "يلزم تثبيت مكوّن قاعدة البيانات المحلية أولًا. اضغط «تفعيل المرجع» ووافق على التثبيت."
    Public Const ConsentDeclined As String = "لم تُمنح موافقة ويندوز، فلم يُثبَّت شيء. اضغط «تفعيل المرجع» حين تكون جاهزًا."
    Public Const CannotHold As String = "لا يمكن حفظ المرجع على هذا الجهاز: نسخة ويندوز فيه لا تدعم مكوّن قاعدة البيانات المحلية. اختر جهازًا أحدث."
    Public Const InstanceNotUsable As String = "لا يمكن استعمال قاعدة البيانات الموجودة على هذا الجهاز للمرجع. اختر جهازًا آخر."
    Public Const NameTaken As String = "على هذا الجهاز قاعدة بيانات أخرى بالاسم نفسه، فلم يُمس شيء. تواصل مع دعم سيلا."
    ''' <summary>
    ''' Failures during first-time preparation tell the user to press enable again so the work
    ''' resumes. The refresh messages further down instead say that the previous copy stays
    ''' readable.
    ''' </summary>
    Public Const Cancelled As String = "أُلغي تجهيز المرجع. اضغط «تفعيل المرجع» ليكمل من حيث توقف."
    Public Const ConnectionLost As String = "انقطع الاتصال بالشركة أثناء النسخ. اضغط «تفعيل المرجع» عند عودة الاتصال ليكمل من حيث توقف."
    Public Const CopyFailed As String = "تعذر نسخ بعض البيانات، فلم يُفعَّل المرجع. أعد المحاولة، وإن تكرر ذلك تواصل مع دعم سيلا."
    Public Const CreateFailed As String = "تعذر إنشاء قاعدة المرجع على هذا الجهاز. أعد المحاولة، وإن تكرر ذلك تواصل مع دعم سيلا."
    Public Const VerifyFailed As String = "لم ينجح فحص حماية المرجع من التعديل، فلم يُفعَّل. تواصل مع دعم سيلا."
    Public Const Busy As String = "يعمل البرنامج على المرجع الآن. انتظر حتى ينتهي."
    ''' <summary>
    ''' Takes one placeholder, {0}, for how far the copied data reaches. RefreshedFormat below uses
    ''' the same single-argument shape.
    ''' </summary>
    Public Const ReadyFormat As String = "المرجع جاهز على هذا الجهاز. البيانات حتى {0}."
    Public Const AlreadyReady As String = "المرجع مفعّل على هذا الجهاز من قبل."
    Public Const FolderFallback As String = "حُفظت ملفات المرجع في المكان المعتاد لمكوّن قاعدة البيانات المحلية، لأن اسم مستخدم ويندوز فيه رموز لا يقبلها."
    Public Const Interrupted As String = "توقف تجهيز المرجع قبل أن يكتمل. اضغط «تفعيل المرجع» ليكمل من حيث توقف."
    Public Const RefreshedFormat As String = "حُدّث المرجع. البيانات حتى {0}."
    Public Const RefreshLost As String = "تعذر تحديث المرجع الآن لانقطاع الاتصال بالشركة. النسخة السابقة تبقى صالحة للقراءة."
    Public Const RefreshEngine As String = "تعذر تشغيل مكوّن قاعدة البيانات المحلية الآن. النسخة السابقة باقية، ويُعاد التحديث مع المزامنة التالية."
    Public Const RefreshFailed As String = "تعذر تحديث المرجع هذه المرة. النسخة السابقة تبقى صالحة للقراءة."
    Public Const RefreshStopped As String = "توقف تحديث المرجع قبل أن يكتمل. النسخة السابقة تبقى صالحة للقراءة."
    Public Const NotEnabled As String = "لا يوجد مرجع على هذا الجهاز."
    Public Const Removed As String = "أُزيلت نسخة التقارير من هذا الجهاز. بياناتكم في الشركة لا تتأثر."
    Public Const RemovedStopped As String = "أُزيلت نسخة التقارير من هذا الجهاز لأن المدير أوقفه."
    Public Const RemoveFailed As String = "تعذرت إزالة المرجع الآن. أغلق «الاستعلام والتقارير» إن كانت مفتوحة ثم أعد المحاولة."
    Public Const Unexpected As String = "حدث خطأ غير متوقع في المرجع؛ النسخة السابقة باقية كما هي."

    ''' <summary>
    ''' These confirmation pieces are assembled by ConfirmEnableText. Only ConfirmSizeFormat and
    ''' ConfirmInstallFormat carry a placeholder, one each.
    ''' </summary>
    Public Const ConfirmTitle As String = "تفعيل المرجع"
    Public Const ConfirmPurpose As String = "المرجع نسخة كاملة من بيانات الشركة للقراءة فقط، تفتح منها التقارير القديمة على هذا الجهاز دون اتصال."
    Public Const ConfirmTrusted As String = "تُنسخ بيانات الشركة إلى هذا الجهاز، فاختر له أجهزة موثوقة فقط."
    Public Const ConfirmSizeFormat As String = "الحجم المتوقع نحو {0} ميغابايت."
    Public Const ConfirmInstallFormat As String = "سيُنزَّل مكوّن قاعدة البيانات المحلية المجاني (نحو {0} ميغابايت) من مايكروسوفت ويُثبَّت مرة واحدة بموافقة واحدة من ويندوز. بالمتابعة توافق على شروط ترخيص مايكروسوفت لهذا المكوّن."
    Public Const ConfirmInstance As String = "سيُحفظ المرجع في قاعدة البيانات المثبتة من قبل على هذا الجهاز، بدل تثبيت مكوّن جديد."
    Public Const ContinueText As String = "متابعة"
    Public Const CancelText As String = "إلغاء"
    Public Const RemoveTitle As String = "إزالة المرجع"
    Public Const RemoveText As String = "ستُحذف نسخة التقارير من هذا الجهاز. بياناتكم في الشركة لا تتأثر."

    ''' <summary>
    ''' The hint strings have no placeholders and are used verbatim.
    ''' </summary>
    Public Const HintEnable As String = "ينسخ بيانات الشركة كاملة إلى هذا الجهاز للقراءة فقط، لتعمل التقارير القديمة دون اتصال."
    Public Const HintAlreadyEnabled As String = "المرجع مفعّل على هذا الجهاز."
    Public Const HintRefresh As String = "يحضر آخر التغييرات من الشركة إلى المرجع الآن، ويتم ذلك تلقائيًا مع كل مزامنة."
    Public Const HintNoReadyReference As String = "لا يوجد مرجع جاهز على هذا الجهاز."
    Public Const HintMenu As String = "خيارات المرجع: إزالة المرجع من هذا الجهاز"

    Public Const NotConfirmed As String = "لم يُفعَّل المرجع."
    Public Const PreparingLine As String = "جارٍ تجهيز المرجع. يمكنك إغلاق الشاشة؛ يستمر التجهيز."
    Public Const RefreshingLine As String = "جارٍ تحديث المرجع..."
    Public Const CancellingLine As String = "جارٍ إلغاء التجهيز..."
    Public Const RemovingLine As String = "جارٍ إزالة المرجع..."
    Public Const ProvisioningKeptForReference As String = "تعذرت إزالة المرجع من هذا الجهاز، فلم يُزل التجهيز. أغلق «الاستعلام والتقارير» ثم أعد المحاولة."

    Public Const StateNone As String = "غير مفعّل"
    Public Const StateReady As String = "جاهز"
    Public Const StateRefreshing As String = "جاهز، ويُحدَّث الآن"
    ''' <summary>
    ''' Needs one argument for {0}. The other state labels are used verbatim.
    ''' </summary>
    Public Const StatePreparingFormat As String = "قيد التجهيز: {0}"
    Public Const StateAttention As String = "يحتاج انتباهك"
    ''' <summary>
    ''' Shown where a last-refresh time would go if no refresh has happened yet.
    ''' </summary>
    Public Const NeverRefreshed As String = "لم يتم بعد"

    ''' <summary>
    ''' A private constructor combined with NotInheritable means the class is never instantiated or
    ''' derived from, so it serves as a holder for shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>اسم المرحلة الظاهر تحت شريط التقدّم.</summary>
    Public Shared Function PhaseText(phase As String) As String
        ' A Nothing phase is mapped to an empty string so it reaches Case Else. An empty or
        ' unrecognised phase key yields the "start" label.
        Select Case If(phase, String.Empty)
            Case "check" : Return "فحص الجهاز"
            Case "engine" : Return "تشغيل مكوّن قاعدة البيانات المحلية"
            Case "install" : Return "تثبيت مكوّن قاعدة البيانات المحلية"
            Case "database" : Return "إنشاء قاعدة المرجع"
            Case "copy" : Return "نسخ البيانات"
            Case "verify" : Return "فحص النسخة"
            Case "refresh" : Return "تحديث المرجع"
            Case Else : Return "البدء"
        End Select
    End Function

    ''' <summary>سطر التقدّم: عدّاد الجداول عند معرفة العدد، وإلا السطر الجاهز.</summary>
    Public Shared Function ProgressLine(p As SilaReferenceManagerProgress) As String
        ' Returning an empty string lets callers assign the result directly, even when no progress
        ' has been reported.
        If p Is Nothing Then Return String.Empty
        ' A table count of zero or less means the count is unknown. In that case the prepared Line
        ' wins if it is non-empty; otherwise the phase label is shown with an ellipsis, e.g. Phase
        ' "copy" and an empty Line give the copy label followed by "…". Line must not be Nothing
        ' here, because .Length is read.
        If p.TablesTotal <= 0 Then Return If(p.Line.Length > 0, p.Line, PhaseText(p.Phase) & "…")
        ' Adding one shows the table currently being worked on, and the cap keeps a finished run
        ' from overshooting. For example, TablesDone=3 and TablesTotal=10 show 4 of 10, while
        ' TablesDone=10 shows 10 of 10, not 11.
        Dim line = "الجدول " & Math.Min(p.TablesDone + 1, p.TablesTotal).ToString(CultureInfo.InvariantCulture) &
                   " من " & p.TablesTotal.ToString(CultureInfo.InvariantCulture)
        ' A negative estimate means unknown, so no remaining-time suffix is added. An estimate of
        ' 0 is still appended and reads as "less than a minute".
        If p.EstimatedRemainingSeconds >= 0 Then line &= "، يتبقى نحو " & DurationWords(p.EstimatedRemainingSeconds)
        Return line
    End Function

    ''' <summary>مدّة بالعربية البشرية.</summary>
    Public Shared Function DurationWords(seconds As Double) As String
        ' Negative inputs also land in this branch.
        If seconds < 60 Then Return "أقل من دقيقة"
        ' Rounds up to whole minutes: 61 seconds gives 2 minutes, and exactly 120 seconds also
        ' gives 2.
        Dim minutes = CInt(Math.Ceiling(seconds / 60.0))
        If minutes = 1 Then Return "دقيقة واحدة"
        If minutes = 2 Then Return "دقيقتين"
        ' Follows Arabic number agreement. 1 and 2 have their own singular and dual words, 3 to 10
        ' use the plural noun, and 11 to 59 use the singular noun.
        If minutes <= 10 Then Return minutes.ToString(CultureInfo.InvariantCulture) & " دقائق"
        If minutes < 60 Then Return minutes.ToString(CultureInfo.InvariantCulture) & " دقيقة"
        ' Hours also round up from minutes. 60 minutes gives 1 hour, 61 minutes gives 2 hours and
        ' so the dual word. Because minutes is at least 60 here, hours is at least 1.
        Dim hours = CInt(Math.Ceiling(minutes / 60.0))
        If hours = 1 Then Return "ساعة واحدة"
        If hours = 2 Then Return "ساعتين"
        ' Applies the same agreement pattern as minutes: the plural for 3 to 10 hours and the
        ' singular beyond 10.
        If hours <= 10 Then Return hours.ToString(CultureInfo.InvariantCulture) & " ساعات"
        Return hours.ToString(CultureInfo.InvariantCulture) & " ساعة"
    End Function

    ''' <summary>زمن UTC معروض بتوقيت الجهاز المحلي.</summary>
    Public Shared Function LocalTime(utc As DateTime) As String
        ' SpecifyKind makes the value be treated as UTC whatever its Kind, so ToLocalTime always
        ' applies the local offset. The fixed pattern with the invariant culture keeps Western
        ' digits and the year/month/day order.
        Return DateTime.SpecifyKind(utc, DateTimeKind.Utc).ToLocalTime().ToString("yyyy/MM/dd HH:mm", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>نص مربع تأكيد التفعيل المتعدّد الأسطر.</summary>
    Public Shared Function ConfirmEnableText(prepared As SilaReferenceManagerResult) As String
        ' Lines are joined with a bare line feed (vbLf), not CR+LF.
        Dim sb As New System.Text.StringBuilder()
        sb.Append(ConfirmPurpose).Append(vbLf).Append(ConfirmTrusted)
        ' The size line appears only for a positive estimate. A zero estimate is treated as
        ' unknown and left out.
        If prepared IsNot Nothing AndAlso prepared.EstimatedMegabytes > 0 Then
            sb.Append(vbLf).Append(String.Format(CultureInfo.InvariantCulture, ConfirmSizeFormat, prepared.EstimatedMegabytes))
        End If
        If prepared IsNot Nothing AndAlso prepared.NeedsInstall Then
            ' Math.Max shows at least 1 megabyte, so an install size of zero or less never prints
            ' as 0.
            sb.Append(vbLf).Append(String.Format(CultureInfo.InvariantCulture, ConfirmInstallFormat,
                                                 Math.Max(1L, prepared.InstallMegabytes)))
        End If
        ' This note is independent of the install note. If a result had NeedsInstall set and Code
        ' equal to ChooseInstance, both lines would appear.
        If prepared IsNot Nothing AndAlso prepared.Code = SilaReferenceManagerCode.ChooseInstance Then
            sb.Append(vbLf).Append(ConfirmInstance)
        End If
        ' When prepared is Nothing, only the fixed purpose and trust lines are returned.
        Return sb.ToString()
    End Function
End Class
