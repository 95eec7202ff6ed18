' Turns activation status strings and cloud error responses into Arabic messages for the user.
' GroupedFailureReason reads pipe-separated status values, and the first segment picks the
' message. CloudError scans an error detail for known code substrings in a fixed order. When none
' match, it tries a rate-limit message built from a JSON retry hint, then any recognizable server
' code, then a message chosen by status code. Both paths share NotStartedMessage. No state is
' kept: every member is shared and the class cannot be instantiated.
Imports System.Text.RegularExpressions

Public NotInheritable Class VelratoActivationMessages
    ''' <summary>
    ''' The private constructor stops the class from being instantiated, so every member is reached
    ''' through the type.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Maps a grouped activation status of the form KIND or KIND|arg|arg to a message.
    ''' lockedBusinessId is read only for BUSINESS_MISMATCH, where a non-empty id is shown so the
    ''' user can pass it on.
    ''' </summary>
    Public Shared Function GroupedFailureReason(status As String, lockedBusinessId As Guid) As String
        ' A null status becomes empty so the StartsWith and Split calls below cannot throw; an
        ' empty status ends in the Case Else generic retry message.
        If String.IsNullOrEmpty(status) Then status = ""

        ' This kind is handled before the Select because it is the only one that builds its text
        ' from extra segments. The trailing pipe is part of the test, so a bare
        ' CODE_BOUND_ELSEWHERE with no segments falls through to the Case Else message.
        If status.StartsWith("CODE_BOUND_ELSEWHERE|", StringComparison.Ordinal) Then
            Dim parts = status.Split("|"c)
            ' The second segment is the device label, wrapped in guillemets; when it is absent or
            ' empty, a generic word for another device is used instead. For
            ' CODE_BOUND_ELSEWHERE|PC-7|2 days the text names «PC-7» and then a since-phrase built
            ' from 2 days.
            Dim deviceLabel = If(parts.Length > 1 AndAlso parts(1).Length > 0, "«" & parts(1) & "»", "آخر")
            ' The optional third segment is free text appended after the since-phrase; it is not
            ' parsed or checked.
            Dim whenPart = If(parts.Length > 2 AndAlso parts(2).Length > 0, " منذ " & parts(2), "")
            Return "هذا الكود مفعّل على الجهاز " & deviceLabel & whenPart & ". " &
                   "كل جهاز يحتاج كوده الخاص من الاشتراك." & Environment.NewLine &
                   "لنقل الكود إلى هذا الجهاز: اضغط «إلغاء تفعيل الجهاز» على الجهاز القديم، " &
                   "أو اطلب من نوفا فك الجهاز، ثم أعد المحاولة بنفس الكود."
        End If

        ' Only the first pipe segment picks the case, so arguments after it, such as the start
        ' date carried by DENIED_NOT_STARTED, never affect matching.
        Select Case status.Split("|"c)(0)
            Case "CODE_NOT_FOUND"
                Return "هذا الكود غير موجود. تحقق من كتابته كما وصلك من نوفا."
            Case "DEVICE_HAS_OTHER_CODE"
                Return "هذا الجهاز مفعّل بكود آخر من الاشتراك نفسه. استخدم كوده الحالي، أو ألغِ تفعيله أولًا ثم أدخل هذا الكود."
            Case "BUSINESS_MISMATCH"
                ' Guid.Empty means no locked id is known, so this message leaves out the id line.
                If lockedBusinessId = Guid.Empty Then
                    Return "هذه الشركة مسجلة على هوية نشاط غير المرتبطة بهذا الاشتراك. تواصل مع نوفا لإضافتها إلى الاشتراك، ثم أعد المحاولة بنفس الكود."
                End If
                ' The D format writes the Guid as hyphenated hex digits, placed on its own line so
                ' the user can copy it.
                Return "هذه الشركة مسجلة على هوية نشاط غير المرتبطة بهذا الاشتراك. أرسل الهوية التالية إلى نوفا لإضافتها، ثم أعد المحاولة بنفس الكود:" & Environment.NewLine & lockedBusinessId.ToString("D")
            Case "SELECT_COMPANY_FIRST"
                Return "هذا كود اشتراك: أنشئ الشركة أو افتحها أولًا، ثم أدخل الكود من داخلها."
            Case "BUSINESS_SELECTION_REQUIRED"
                Return "النشاط المحدد غير موجود في هذا الاشتراك. أعد فتح التفعيل واختر النشاط من القائمة."
            Case "STALE_CONTEXT"
                Return "تغيرت الشركة أثناء التفعيل. أعد فتح شاشة التفعيل للشركة المطلوبة."
            Case "DENIED_Agreement"
                Return "هذا الاشتراك موقوف أو منتهٍ أو لم يبدأ بعد. تواصل مع نوفا."
            Case "DENIED_Device"
                Return "تم إيقاف هذا الجهاز في الاشتراك. تواصل مع نوفا لإعادة تفعيله أو استخدم كودًا آخر من الاشتراك نفسه."
            Case "DENIED_Business"
                Return "هذه الشركة غير مضافة إلى هذا الاشتراك. تواصل مع نوفا لإضافتها."
            Case "DENIED_NOT_STARTED"
                ' The whole status is passed so its second segment can be read as a start date; a
                ' missing or malformed date gives the undated message.
                Return NotStartedMessage(NotStartedDateFromStatus(status))
            Case "DENIED_EXPIRED"
                Return "انتهى هذا الاشتراك. بعد التجديد مع نوفا أعد المحاولة بنفس الكود."
            Case "DENIED_SUSPENDED"
                Return "هذا الاشتراك موقوف مؤقتًا. تواصل مع نوفا لإعادة تفعيله."
            Case "DENIED_REVOKED"
                Return "أُلغي هذا الاشتراك. تواصل مع نوفا."
            Case "DENIED_BUSINESS_NOT_COVERED"
                Return "هذه الشركة غير مضافة إلى هذا الاشتراك. تواصل مع نوفا لإضافتها، ثم أعد المحاولة بنفس الكود."
            Case "DENIED_DEVICE_BLOCKED"
                Return "تم حظر هذا الجهاز في الاشتراك. تواصل مع نوفا لإعادة تفعيله أو استخدم كودًا آخر من الاشتراك نفسه."
            Case "DENIED_DEVICE_DEACTIVATED"
                Return "أُلغي تفعيل هذا الجهاز من مركز نوفا. أدخل كودًا جديدًا أو تواصل مع نوفا."
            Case "ServerRejected"
                Return "لم يُقبل هذا الكود لهذا الجهاز؛ غالبًا لأنه مفعّل على جهاز آخر. كل جهاز يحتاج كوده الخاص من الاشتراك؛ وإن تكرر أرسل الرمز إلى نوفا."
            ' Any unknown kind, including the empty string from a null status, gets the generic
            ' retry message.
            Case Else
                Return "تعذر إتمام التفعيل. أعد المحاولة بنفس الكود، وإن تكرر أرسل الرمز إلى نوفا."
        End Select
    End Function

    ''' <summary>
    ''' Formats the start date in the machine's local time zone. With no value, as every CloudError
    ''' call passes, a message without a date is returned. The slashes in the format string are
    ''' replaced by the current culture's date separator, and the current culture's calendar
    ''' applies.
    ''' </summary>
    Public Shared Function NotStartedMessage(startsAtUtc As DateTime?) As String
        If startsAtUtc.HasValue Then
            Return "هذا الاشتراك يبدأ يوم " & startsAtUtc.Value.ToLocalTime().ToString("yyyy/MM/dd") & ". يعمل تلقائيًا من ذلك اليوم، أو اطلب من نوفا السماح بالتفعيل المبكر."
        End If

        Return "هذا الاشتراك لم يبدأ بعد. يعمل تلقائيًا من يوم بدايته، أو اطلب من نوفا السماح بالتفعيل المبكر."
    End Function

    ''' <summary>
    ''' Reads the second pipe segment as a UTC start date. It returns Nothing when there is no
    ''' second segment or the text matches none of the three exact formats.
    ''' </summary>
    Private Shared Function NotStartedDateFromStatus(status As String) As DateTime?
        Dim parts = (If(status, "")).Split("|"c)
        If parts.Length < 2 Then Return Nothing

        Dim start As DateTime
        ' AssumeUniversal treats the zone-less text as UTC, and AdjustToUniversal keeps the result
        ' in UTC with Kind Utc, so ToLocalTime in NotStartedMessage shifts it correctly. The
        ' invariant culture keeps parsing independent of user settings.
        If Not DateTime.TryParseExact(parts(1), {"yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-dd HH:mm:ss"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AdjustToUniversal Or Globalization.DateTimeStyles.AssumeUniversal, start) Then Return Nothing

        Return start
    End Function

    ''' <summary>
    ''' Picks a message for a failed cloud request from its status code and raw error detail. The
    ''' checks are ordinal, case-sensitive substring tests run top to bottom, and the first hit
    ''' wins. A specific code must therefore come before any shorter code it contains.
    ''' </summary>
    Public Shared Function CloudError(statusCode As Integer, detail As String) As String
        ' A null detail becomes empty so every Contains call is valid; with an empty detail, only
        ' the status-code fallbacks at the end can apply.
        If detail Is Nothing Then detail = ""

        If detail.Contains("ACTIVATION_CODE_NOT_FOUND") Then Return "كود التفعيل غير موجود. تحقق من كتابته ثم أعد المحاولة."
        If detail.Contains("DEVICE_SQL_BINDING_UNAVAILABLE") Then Return "هذا الجهاز غير مفعّل لهذه الشركة. اضغط «التفعيل» وأدخل كود التفعيل."
        If detail.Contains("CLOUD_DEVICE_PILOT_NOT_APPROVED") Then Return "لم يكتمل ربط هذه الشركة بالاشتراك. تواصل مع نوفا."
        If detail.Contains("CLOUD_DEVICE_PILOT_MAINTENANCE_UNSUPPORTED") Then Return "هذه العملية غير متاحة لهذه الشركة حاليًا. تواصل مع نوفا دون حذف الشركة أو إعادة تفعيلها."
        If detail.Contains("GROUPED_TRANSITION_PENDING") Then Return "يوجد طلب انتقال محفوظ لهذه الشركة. استكمله من الجهاز الأول وبالكود نفسه."
        If detail.Contains("GROUPED_MIXED_TENANT_REQUIRES_MIGRATION") Then Return "هذا الحساب يضم عدة شركات. تواصل مع نوفا لمراجعة ربطها بالاشتراك قبل المتابعة."
        If detail.Contains("GROUPED_EXISTING_LICENSE_REQUIRES_MIGRATION") Then Return "لهذه الشركة كود تفعيل سابق. تواصل مع نوفا لنقله إلى الاشتراك؛ لا تحذف الكود القديم."
        If detail.Contains("LICENSE_SCOPE_OWNERSHIP_CONFLICT") Then Return "هذا الكود يخص عميلًا آخر غير صاحب الشركة السحابية. تواصل مع نوفا."
        If detail.Contains("LICENSE_SCOPE_NOT_APPROVED") Then Return "هذه الشركة السحابية غير مربوطة بعميل في مركز نوفا. تواصل مع نوفا لربطها بحسابك، ثم أعد التفعيل بالكود نفسه."
        If detail.Contains("LICENSE_CUSTOMER_MISMATCH") Then Return "هذا الكود مفعّل لعميل آخر غير مالك هذه الشركة السحابية. تواصل مع نوفا لمراجعة ربط الشركة بالعميل."
        If detail.Contains("LICENSE_SCOPE_NOT_OWNED") Then Return "هذا الكود لا يخص حساب هذه الشركة السحابية. تواصل مع نوفا لربط الاشتراك الصحيح، ثم أعد التفعيل بالكود نفسه."
        If detail.Contains("LICENSE_BUSINESS_NOT_COVERED") Then Return "هذه الشركة غير مضافة إلى هذا الاشتراك. تواصل مع نوفا لإضافتها، ثم أعد التفعيل بالكود نفسه."
        ' This must stay above the LICENSE_BOUND test further down, which would otherwise also
        ' match this code.
        If detail.Contains("LICENSE_BOUND_TO_ANOTHER_COMPANY") Then Return "هذا الكود مرتبط بشركة أخرى. تواصل مع نوفا قبل إعادة التفعيل."
        If detail.Contains("COMPANY_NOT_OWNED") Then Return "هذه الشركة لا تتبع حسابك السحابي. تواصل مع نوفا لربطها بحسابك، ثم أعد التفعيل بالكود نفسه."
        If detail.Contains("INVALID_OR_USED_CODE") Then Return "كود التفعيل غير صحيح أو سبق استخدامه. تحقق من الكود، وإن تكرر فاطلب من نوفا كودًا جديدًا."
        If detail.Contains("AGREEMENT_SEAT_BLOCKED") Then Return "تم إيقاف هذا الجهاز في الاشتراك. تواصل مع نوفا لإعادة تفعيله؛ لا تحتاج إلى كود بديل."
        If detail.Contains("AGREEMENT_SUSPENDED") Then Return "هذا الاشتراك موقوف مؤقتًا. تواصل مع نوفا لإعادة تفعيله."
        If detail.Contains("AGREEMENT_STOPPED") OrElse detail.Contains("AGREEMENT_REVOKED") Then Return "أُلغي هذا الاشتراك. تواصل مع نوفا."
        If detail.Contains("AGREEMENT_EXPIRED") Then Return "انتهى هذا الاشتراك. بعد التجديد مع نوفا أعد التفعيل بالكود نفسه."
        If detail.Contains("AGREEMENT_NOT_STARTED") Then Return NotStartedMessage(Nothing)
        If detail.Contains("DEVICE_LICENSE_BINDING_MISSING") OrElse detail.Contains("COMPANY_LICENSE_BINDING_MISSING") Then Return "فُقد ربط هذه الشركة بكود التفعيل. اضغط «التفعيل» وأدخل الكود من جديد."
        ' This test sits before the broader CLOUD_DEVICE catch-all below, as do the other
        ' CLOUD_DEVICE_PILOT checks above it.
        If detail.Contains("CLOUD_DEVICE_PILOT_AGREEMENT_REQUIRED") Then Return "هذه الشركة السحابية غير مضافة إلى اشتراك هذا الكود. اطلب من نوفا إضافتها إلى الاشتراك ثم أعد التفعيل بالكود نفسه."
        If detail.Contains("CLOUD_DEVICE_PILOT_REQUIRED") Then Return "لم يكتمل تجهيز صلاحيات هذا الجهاز للشركة. تواصل مع نوفا."
        If detail.Contains("CLOUD_SQL_WATCHDOG_UNAVAILABLE") Then Return "خدمة نوفا غير جاهزة لفتح الشركة الآن. أعد المحاولة بعد قليل، وإن تكرر فتواصل مع نوفا."
        If detail.Contains("DEVICE_SCOPE_CHANGED") OrElse detail.Contains("DEVICE_SCOPE_UNAVAILABLE") Then Return "تغيرت بيانات الجهاز أو الشركة. أعد اختيار الشركة للتحقق."
        If detail.Contains("SQL_AUTHORITY_") OrElse detail.Contains("SQL_FRESH_LEASE_") Then Return "تعذر التحقق من صلاحية هذا الجهاز للشركة. أعد فتح الشركة، وإن تكرر فتواصل مع نوفا."
        ' Catch-all for any cloud device, activation or SQL code not matched by the specific tests
        ' above.
        If detail.Contains("CLOUD_DEVICE") OrElse detail.Contains("CLOUD_ACTIVATION") OrElse detail.Contains("CLOUD_SQL") Then Return "تعذر التحقق من هذا الجهاز للشركة. الطلب محفوظ؛ أعد المحاولة أو تواصل مع نوفا."

        If detail.Contains("INITIAL_PASSWORD_REQUIRED") Then Return "أدخل كلمة المرور لإنشاء الشركة. إن لم يظهر الحقل، حدّث برنامج نوفا."
        If detail.Contains("INITIAL_PASSWORD_INVALID") Then Return "أدخل كلمة مرور من 1 إلى 128 حرفًا أو رقمًا."
        If detail.Contains("INITIAL_USERNAME_INVALID") Then Return "أدخل اسم المستخدم بصورة صحيحة."
        If detail.Contains("COMPANY_SETUP_INVALID") Then Return "راجع نوع النشاط ودليل الحسابات وبداية السنة المالية."
        If detail.Contains("TRIAL_PHONE_ATTEMPT_") Then Return "تغيرت بيانات طلب التحقق. راجع الرقم واطلب رمزًا جديدًا."
        If detail.Contains("TRIAL_PHONE_WAIT") Then Return "انتظر دقيقة قبل إعادة إرسال الرمز."
        If detail.Contains("TRIAL_PHONE_USED") Then Return "سبق استخدام التجربة بهذا الرقم. تواصل مع دعم نوفا لمراجعة طلب تجربة إضافية."
        If detail.Contains("TRIAL_PHONE_VERIFICATION_REQUIRED") Then Return "يلزم التحقق من رقم الواتساب لإنشاء التجربة. استخدم أحدث نسخة ثم أعد التحقق."
        If detail.Contains("TRIAL_PHONE_CODE_EXPIRED") Then Return "انتهى الرمز أو استُنفدت محاولاته. اطلب رمزًا جديدًا."
        If detail.Contains("TRIAL_PHONE_CODE_INVALID") Then Return "رمز التحقق غير صحيح."
        If detail.Contains("TRIAL_PHONE_INVALID") Then Return "أدخل رقم الواتساب الصحيح واختر الدولة، أو أدخله مع مفتاح الدولة."
        If detail.Contains("TRIAL_PHONE_UNAVAILABLE") OrElse detail.Contains("TRIAL_PHONE_SEND_FAILED") Then Return "تعذر إرسال رمز الواتساب مؤقتًا. حاول لاحقًا أو تواصل مع دعم نوفا."
        If detail.Contains("ACTIVATION_OVERRIDE_INVALID") Then Return "انتهت الموافقة على إعادة المحاولة. ابدأ المحاولة من جديد."
        If detail.Contains("ACTIVATION_OVERRIDE_UNAVAILABLE") Then Return "تجاوز الانتظار غير متاح الآن. أعد المحاولة بعد انتهاء المدة."
        ' Prefix catch-all for override codes other than the two specific ones just above.
        If detail.Contains("ACTIVATION_OVERRIDE_") Then Return "تعذر السماح بمحاولة إضافية. أعد المحاولة لاحقًا أو تواصل مع نوفا."
        ' This is checked before the 429 test so this code keeps its fixed 15-minute text whatever
        ' the status code.
        If detail.Contains("ADMINISTRATION_RATE_LIMIT") Then Return "محاولات كثيرة لكلمة مرور الإدارة. انتظر 15 دقيقة ثم أعد المحاولة."
        ' Any other 429 response gets a wait message from the detail's retry hint before the later
        ' detail checks run. The codes tested after this line are therefore reported only for
        ' non-429 responses.
        If statusCode = 429 Then Return CloudWaitMessage(detail)

        If detail.Contains("ADMINISTRATION_PASSWORD_INVALID") Then Return "كلمة المرور غير صحيحة."
        If detail.Contains("ADMINISTRATION_CONFIRMATION_REQUIRED") Then Return "اكتب الاسم الحالي كاملًا لتأكيد العملية."
        If detail.Contains("ADMINISTRATION_NAME_REQUIRED") Then Return "أدخل اسم العميل واسم الشركة."
        If detail.Contains("ADMINISTRATION_BUSY") OrElse detail.Contains("COMPANY_BUSY") Then Return "توجد عملية جارية. انتظر اكتمالها ثم أعد المحاولة."
        If detail.Contains("ADMINISTRATION_REQUEST_MISMATCH") Then Return "الطلب المحفوظ يختلف عن البيانات الحالية. تابع الطلب السابق أولًا."
        If detail.Contains("ADMINISTRATION_REQUEST_NOT_FOUND") Then Return "لم يصل الطلب إلى السيرفر بعد. اضغط متابعة لإرساله بالمعرف نفسه."

        If detail.Contains("TRIAL_RELEASE_CODE_INVALID") Then Return "رمز الدعم غير صحيح."
        If detail.Contains("TRIAL_ALREADY_CLAIMED") Then Return "سبق استخدام التجربة على هذا الجهاز. تواصل مع نوفا لتفعيل شركتك."
        If detail.Contains("TRIAL_PURGED") OrElse detail.Contains("COMPANY_PURGED") OrElse detail.Contains("TRIAL_EXPIRED") Then Return "انتهت التجربة على الخدمة. إذا كانت لديك نسخة شخصية، يستطيع دعم نوفا استعادتها بعد الاشتراك."
        If detail.Contains("BACKUP_ADMIN_PASSWORD_INVALID") Then Return "كلمة المرور غير صحيحة."
        If detail.Contains("BACKUP_ALREADY_RUNNING") Then Return "يوجد طلب نسخ أو استعادة جارٍ لهذه الشركة. انتظر اكتمالها ثم أعد المحاولة."
        If detail.Contains("BACKUP_EXPIRED") Then Return "انتهت صلاحية تنزيل هذه النسخة. ابدأ نسخة جديدة."
        ' This must come before the bare CAPACITY test below, which also matches this code.
        If detail.Contains("BACKUP_CAPACITY") Then Return "مساحة السيرفر غير كافية لتجهيز نسخة الآن. تواصل مع دعم نوفا."
        If detail.Contains("BACKUP_SOURCE_ENCRYPTION_UNSUPPORTED") Then Return "تشفير قاعدة البيانات يحتاج تجهيز نسخة محمولة بواسطة الدعم."
        If detail.Contains("COMPANY_MAINTENANCE") Then Return "يجري دعم نوفا استعادة بيانات الشركة. أعد الاتصال بعد اكتمال الصيانة."
        If detail.Contains("CAPACITY") OrElse detail.Contains("TEMPLATE_NOT_READY") Then Return "تجهيز التجارب غير متاح مؤقتًا. حاول لاحقًا."
        If detail.Contains("LICENSE_PASSWORD_REQUIRED") Then Return "أدخل كلمة مرور كود التفعيل."
        If detail.Contains("LICENSE_PASSWORD_INVALID") Then Return "كلمة مرور الكود غير صحيحة."
        If detail.Contains("LICENSE_DEVICE_BLOCKED") Then Return "هذا الجهاز محظور على هذا الكود. تواصل مع نوفا."
        If detail.Contains("LICENSE_EXPIRED") Then Return "انتهى اشتراك هذا الكود. تواصل مع نوفا لتجديده."
        If detail.Contains("LICENSE_NOT_STARTED") Then Return NotStartedMessage(Nothing)
        If detail.Contains("DEVICE_UNAVAILABLE") Then Return "تم إيقاف ربط هذا الجهاز بحسابك السحابي. تواصل مع نوفا لإعادة ربطه."
        If detail.Contains("LICENSE_NOT_FOUND") Then Return "كود التفعيل غير موجود. تحقق من كتابته."
        If detail.Contains("LICENSE_PRODUCT_MISMATCH") Then Return "هذا الكود خاص ببرنامج آخر. استخدم كود نوفا."
        If detail.Contains("LICENSE_KIND_NOT_SUPPORTED") Then Return "نوع هذا الكود لا يدعم تفعيل الشركة السحابية. تواصل مع نوفا."
        If detail.Contains("LICENSE_SUSPENDED") Then Return "هذا الكود موقوف. تواصل مع نوفا لإعادة تفعيله."
        If detail.Contains("LICENSE_REVOKED") Then Return "تم إلغاء هذا الكود. تواصل مع نوفا."
        If detail.Contains("LICENSE_TERMS_INCOMPLETE") Then Return "مدة اشتراك هذا الكود غير مكتملة. تواصل مع نوفا دون حذف الكود."
        If detail.Contains("LICENSE_DEVICE_OR_PASSWORD_REJECTED") Then Return "لم يُقبل الكود لهذا الجهاز. تحقق من الكود وكلمة المرور، أو تواصل مع نوفا."
        ' Both names are tested because LICENSE_BOUND is not a substring of LICENSE_DEVICE_BOUND.
        ' LICENSE_BOUND_TO_ANOTHER_COMPANY was already caught earlier.
        If detail.Contains("LICENSE_BOUND") OrElse detail.Contains("LICENSE_DEVICE_BOUND") Then Return "هذا الكود مستخدم على شركة أو جهاز آخر. تواصل مع نوفا."
        If detail.Contains("LICENSE_NOT_ACTIVE") Then Return "هذا الكود غير نشط لهذا البرنامج. تواصل مع نوفا."
        If detail.Contains("COMPANY_QUOTA") Then Return "تسمح التجربة بشركة واحدة فقط."

        ' No known code matched, so an error code taken from the detail, if there is one, is shown
        ' for the user to quote.
        Dim code = RecognizedServerCode(detail)
        If code.Length > 0 Then Return "رفض خادم نوفا الطلب. أرسل الرمز " & code & " إلى نوفا."
        ' Without a usable code, a status of 500 or above gets a retry-later message and a zero or
        ' negative status gets a connection message. Any other status gets the generic rejection.
        If statusCode >= 500 Then Return "تعذر إكمال الطلب على خدمة نوفا. طلبك محفوظ؛ أعد المحاولة لاحقًا."
        If statusCode <= 0 Then Return "تعذر تنفيذ الطلب. تحقق من اتصالك بالإنترنت ثم أعد المحاولة."
        Return "رفض خادم نوفا الطلب. أعد المحاولة، وإن تكرر فتواصل مع نوفا."
    End Function

    ''' <summary>
    ''' Builds the 429 message from a RetryAfterSeconds property in a JSON object detail; the
    ''' property name is matched case-insensitively. Anything that cannot be used falls back to the
    ''' fixed 15-minute text.
    ''' </summary>
    Private Shared Function CloudWaitMessage(detail As String) As String
        Try
            Dim token = Newtonsoft.Json.Linq.JObject.Parse(detail).GetValue("RetryAfterSeconds", StringComparison.OrdinalIgnoreCase)
            If token IsNot Nothing AndAlso token.Type = Newtonsoft.Json.Linq.JTokenType.Integer Then
                Dim seconds As Long
                ' NumberStyles.None rejects a sign, so negative values fail here, as do integers
                ' too large for Long.
                If Not Long.TryParse(token.ToString(), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, seconds) Then Return "محاولات كثيرة. انتظر 15 دقيقة ثم أعد المحاولة."
                ' Only 1 to 86400 seconds are used; zero or more than a day falls through to the
                ' 15-minute default.
                If seconds > 0 AndAlso seconds <= 86400 Then
                    If seconds <= 60 Then Return "محاولات كثيرة. انتظر نحو دقيقة ثم أعد المحاولة."
                    ' Rounds up to whole minutes: 61 seconds gives 2, 90 gives 2, and 86400 gives
                    ' 1440.
                    Dim minutes = CInt(Math.Ceiling(seconds / 60.0))
                    Return "محاولات كثيرة. انتظر نحو " & minutes.ToString(Globalization.CultureInfo.CurrentCulture) & " دقيقة ثم أعد المحاولة."
                End If
            End If
        Catch ex As Newtonsoft.Json.JsonException
        End Try
        ' Reached when the detail is not a JSON object, the property is missing or not an integer,
        ' or the value is out of range. A JsonException from parsing is swallowed above and ends
        ' here too.
        Return "محاولات كثيرة. انتظر 15 دقيقة ثم أعد المحاولة."
    End Function

    ''' <summary>
    ''' Returns a code the user can quote. It first tries the error field of a JSON-looking detail,
    ''' then the whole trimmed detail if it already looks like a code, and otherwise returns an
    ''' empty string.
    ''' </summary>
    Public Shared Function RecognizedServerCode(detail As String) As String
        Dim code = CloudJsonErrorCode(detail)
        If code.Length > 0 Then Return code

        Dim value = If(detail, String.Empty).Trim()
        ' A bare code must start with an uppercase letter, followed by one or more uppercase
        ' letters, digits or underscores, 2 to 80 characters in all. So " RATE_X " gives RATE_X,
        ' while lowercase words or sentences give empty.
        If value.Length >= 2 AndAlso value.Length <= 80 AndAlso Regex.IsMatch(value, "^[A-Z][A-Z0-9_]+$") Then Return value

        Return String.Empty
    End Function

    ''' <summary>
    ''' Extracts the error value with a regex on the raw text rather than a JSON parse, so it also
    ''' finds the field inside partial or embedded JSON.
    ''' </summary>
    Private Shared Function CloudJsonErrorCode(detail As String) As String
        Try
            ' A null or whitespace detail returns empty before any regex runs.
            If String.IsNullOrWhiteSpace(detail) Then Return String.Empty
            ' The capture allows 1 to 80 letters, digits or underscores directly followed by the
            ' closing quote, so a longer value does not match at all.
            Dim match = Regex.Match(detail, """error""\s*:\s*""([A-Za-z0-9_]{1,80})""")
            If Not match.Success Then Return String.Empty
            Dim value = match.Groups(1).Value
            ' The second check requires uppercase, so an error value of bad_code matches above but
            ' is rejected here.
            If Not Regex.IsMatch(value, "^[A-Z0-9_]{1,80}$") Then Return String.Empty
            Return value
        Catch
            ' Any exception from the regex work yields an empty code, which lets
            ' RecognizedServerCode go on to the bare-code check.
            Return String.Empty
        End Try
    End Function
End Class
