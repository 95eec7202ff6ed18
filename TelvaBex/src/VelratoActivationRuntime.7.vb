' Turns the result of an activation replacement into text for the user: an Arabic summary message,
' a stable diagnostic code, and a details block with a cause, a remedy and a filtered status. The
' message and code functions read Status the same way. They take the text before the first "|",
' upper-case it and drop a leading "DENIED_", so "denied_device|42" becomes "DEVICE". When no
' known exception is attached, the details block falls back to the summary message, so the two
' stay consistent.
Imports Newtonsoft.Json
Imports System
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.Json

Partial Public Module SilaActivationRuntime

    Public Function ReplacementOutcomeMessage(result As SilaActivationReplacementResult) As String
        ' This check is guarded by IsNot Nothing and comes before the null check, so an
        ' online-required status wins over every other case.
        If result IsNot Nothing AndAlso result.Status = "BRANCH_ONLINE_REQUIRED" Then Return "التفعيل يحتاج الاتصال بالشركة. انتظر عودة الاتصال."
        ' Unlike the other two functions, this one accepts Nothing and returns a generic retry
        ' message for it.
        If result Is Nothing Then Return "تعذر إكمال التفعيل. أعد المحاولة بنفس الكود؛ ستجد السبب والحل في «التفاصيل»."
        ' Allowed takes priority over Status; CleanupPending only chooses between the two success
        ' texts.
        If result.Allowed Then
            Return If(result.CleanupPending,
                "تم التفعيل. سيُستكمل تنظيف البيانات القديمة تلقائيًا؛ يمكنك متابعة العمل.",
                "تم التفعيل وتنظيف بيانات التفعيل السابقة. يمكنك متابعة العمل.")
        End If
        ' Accepted by the center but not allowed locally means the local save failed, so the user
        ' is told to retry with the same code.
        If result.ServerAccepted Then
            Return "قَبِل المركز الكود، لكن تعذر إكمال حفظ التفعيل على الجهاز. أعد المحاولة بنفس الكود لاستكمال العملية؛ ستجد السبب والحل في «التفاصيل»."
        End If
        ' Splitting an empty string yields one empty element, so index 0 is always present.
        Dim status = (If(result.Status, String.Empty)).Split("|"c)(0).ToUpperInvariant()
        ' Seven is the length of "DENIED_".
        If status.StartsWith("DENIED_", StringComparison.Ordinal) Then status = status.Substring(7)
        Select Case status
            Case "LICENSE_SUSPENDED", "AGREEMENT_SUSPENDED", "DEVICE_SUSPENDED", "DENIED_AGREEMENT", "DENIED_DEVICE", "LICENSE_DISABLED", "CODE_DISABLED", "SUSPENDED", "DEVICE_BLOCKED", "DEACTIVATED", "REVOKED", "AGREEMENT", "DEVICE"
                Return "الكود المُدخل موقوف من الإدارة. لم يُستبدل التفعيل الحالي. يلزم إعادة تشغيله من المركز أو استخدام كود آخر ساري."
            Case "CODE_NOT_FOUND", "LICENSENOTFOUND", "INVALID_CODE", "CODENOTFOUND", "INVALID_KEY"
                Return "الكود المُدخل غير صحيح أو حُذف من المركز. لم يُستبدل التفعيل الحالي. تحقق من الكود أو استخدم كودًا آخر ساريًا."
            Case "REPLACEMENT_CENTER_UPDATE_REQUIRED"
                Return "يلزم تحديث مركز التفعيل لإكمال الاستبدال التلقائي. التفعيل السابق محفوظ؛ تواصل مع نوفا ثم أعد المحاولة بنفس الكود."
            Case "EXPIRED", "NOT_STARTED"
                Return "الكود المُدخل خارج مدة صلاحيته الحالية. لم يُستبدل التفعيل السابق. راجع تاريخ بداية الاشتراك أو جدّده من المركز ثم أعد المحاولة."
            Case "STALE_CONTEXT", "BUSINESS_SELECTION_REQUIRED", "BUSINESS_MISMATCH", "SELECT_COMPANY_FIRST", "BUSINESS_NOT_COVERED", "BUSINESS"
                Return "تعذر ربط الكود بالشركة المختارة. افتح الشركة المطلوبة، ثم أدخل الكود واختر اسمها من الاشتراك. بيانات الشركة محفوظة."
            Case "CODE_BOUND_TO_OTHER_DEVICE", "CODEBOUNDELSEWHERE", "CODE_BOUND_ELSEWHERE"
                Return "الكود مرتبط بجهاز آخر. لم يتغير التفعيل الحالي. حرّر الكود من الجهاز الآخر عبر المركز أو استخدم كودًا آخر ساريًا."
            ' Any unmatched status, including an empty one, gets the generic retry text.
            Case Else
                Return "لم يتأكد اكتمال التفعيل بهذه المحاولة. أعد المحاولة بنفس الكود لاستكمال العملية، أو افتح «التفاصيل» لمعرفة السبب والحل. بيانات الشركة محفوظة."
        End Select
    End Function

    Public Function ReplacementDiagnosticCode(result As SilaActivationReplacementResult) As String
        ' The checks run in a fixed order: pending cleanup on success first, then the failure's
        ' exception type, then ServerAccepted, then Status. An attached exception therefore
        ' outranks any status text.
        If result.Allowed AndAlso result.CleanupPending Then Return "ACTIVATION_CLEANUP_PENDING"
        If TypeOf result.Failure Is UnauthorizedAccessException Then Return "ACTIVATION_LOCAL_WRITE_DENIED"
        If TypeOf result.Failure Is IOException Then Return "ACTIVATION_LOCAL_FILE_BUSY"
        ' Database errors and timeouts are both reported as the center being unavailable.
        If TypeOf result.Failure Is SqlException OrElse TypeOf result.Failure Is TimeoutException Then Return "ACTIVATION_CENTER_UNAVAILABLE"
        If result.ServerAccepted Then Return "ACTIVATION_SAVE_PENDING"
        Dim status = (If(result.Status, "")).Split("|"c)(0).ToUpperInvariant()
        If status.StartsWith("DENIED_", StringComparison.Ordinal) Then status = status.Substring(7)
        Select Case status
            Case "LICENSE_SUSPENDED", "AGREEMENT_SUSPENDED", "DEVICE_SUSPENDED", "LICENSE_DISABLED", "CODE_DISABLED", "DEACTIVATED", "REVOKED", "AGREEMENT", "DEVICE", "SUSPENDED", "DEVICE_BLOCKED"
                Return "ACTIVATION_CODE_STOPPED"
            Case "INVALID_KEY", "CODE_NOT_FOUND", "INVALID_CODE", "CODENOTFOUND", "LICENSENOTFOUND"
                Return "ACTIVATION_CODE_INVALID"
            Case "REPLACEMENT_CENTER_UPDATE_REQUIRED"
                Return "ACTIVATION_CENTER_UPDATE_REQUIRED"
            ' This status has its own code here, but ReplacementOutcomeMessage sends it to its
            ' generic branch.
            Case "TRANSPORTUNAVAILABLE"
                Return "ACTIVATION_CENTER_UNAVAILABLE"
        End Select
        ' Anything not matched above ends here, including an empty status.
        Return "ACTIVATION_RETRY_REQUIRED"
    End Function

    Public Function ReplacementOutcomeDetails(result As SilaActivationReplacementResult) As String
        Dim solution As String
        ' These exception checks match the ones in ReplacementDiagnosticCode, so each cause text
        ' lines up with its code.
        If TypeOf result.Failure Is UnauthorizedAccessException Then
            solution = "السبب: منع Windows الكتابة في ملفات التفعيل. الحل: امنح حساب المستخدم صلاحية التعديل على مجلد بيانات تفعيل نوفا، ثم أعد المحاولة بنفس الكود. لا تحذف بيانات الشركة."
        ElseIf TypeOf result.Failure Is IOException Then
            solution = "السبب: تعذر الوصول إلى ملف محلي أو حفظه. الحل: أغلق نسخة نوفا المكررة، وتحقق من مساحة القرص وصلاحية المجلد وبرنامج الحماية، ثم أعد المحاولة بنفس الكود. لا تحذف ملفات يدويًا."
        ElseIf TypeOf result.Failure Is SqlException OrElse TypeOf result.Failure Is TimeoutException Then
            solution = "السبب: لم تكتمل استجابة مركز التفعيل. الحل: تحقق من الاتصال بالمركز ثم أعد المحاولة بنفس الكود؛ تستخدم المحاولة معرّف العملية السابق لمنع تكرار الاستبدال."
        Else
            ' With no recognized exception, the summary message is reused and a hint about sending
            ' the support reference is added.
            solution = "الحل: " & ReplacementOutcomeMessage(result) &
                Environment.NewLine & "عند استمرار المشكلة انسخ مرجع الدعم من هذه النافذة وأرسله إلى نوفا. لا يلزم حذف الملفات أو تغيير بيانات الشركة."
        End If

        ' A null status becomes "UNKNOWN". Case is kept here, unlike in the other two functions.
        Dim status = (If(result.Status, "UNKNOWN")).Split("|"c)(0)
        ' Only a token of 1 to 80 ASCII letters, digits or underscores is shown. Anything else is
        ' replaced, for example "" from "|x" or text containing spaces.
        If Not System.Text.RegularExpressions.Regex.IsMatch(status, "^[A-Za-z0-9_]{1,80}$") Then
            status = "UNKNOWN"
        End If
        Return solution & Environment.NewLine & "حالة العملية: " & status
    End Function

End Module
