' Chooses the seat transport for the running installation and uses it to bind and release web and
' AI seats for users. Service replies, cloud replies, SQL errors and result rows are all turned
' into VelratoWebSeatResult codes and then into Arabic messages. For the perpetual route, the last
' decisive allow or refuse answer is kept twice: in shared fields guarded by perpetualGate, and in
' a store keyed by a SHA-256 hash of the code. SetUserWeb and SetUserAi change one user's flags
' and seat. Sync reconciles the flags in sila_web.UserAccess with the service's status list,
' disables users who lost a seat or cannot get one, releases orphan seats, and writes the counts
' to sila_web.Settings. SyncIfDue limits Sync to once per SyncInterval for each connection string.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' مقاعد دخول الويب والذكاء الاصطناعي للمستخدمين: تُربط وتُفك عبر خدمة التفعيل،
''' وتُزامَن علامات المستخدمين في قاعدة البيانات مع المقاعد التي تعيدها الخدمة.
''' </summary>
Public NotInheritable Class VelratoWebSeats

    ''' <summary>نوع مقعد دخول الويب.</summary>
    Public Const WebKind As String = "WebUser"
    ''' <summary>نوع مقعد الذكاء الاصطناعي.</summary>
    Public Const AiKind As String = "Bot"

    ''' <summary>
    ''' MarkWebRoute writes this code into Settings.PausedCode, and clears it only while the column
    ''' still holds this exact value, so any other pause code is left in place.
    ''' </summary>
    Public Const LegacyPausedCode As String = "WEB_POINTS_REQUIRED"
    ''' <summary>
    ''' Shown for the Legacy route and by RequirePointsRoute. RouteStopMessage also returns it when
    ''' the perpetual decision is positive.
    ''' </summary>
    Public Const LegacyMessage As String = "غير متاح: نوفا ويب والذكاء الاصطناعي للمشتركين بنظام النقاط فقط"
    ''' <summary>لم يصل بعد قرار مركز التفعيل لمقاعد شركة الكود الدائم.</summary>
    Public Const PerpetualUnconfirmedMessage As String = "لم يصل بعد تأكيد مركز التفعيل لمقاعد خدمات هذا الكود الدائم؛ تُعاد المحاولة تلقائيًا، وتحقق من الإنترنت إن استمر التوقف"
    ''' <summary>رفض مركز التفعيل صراحة مقاعد شركة الكود الدائم.</summary>
    Public Const PerpetualRefusedMessage As String = "رفض مركز التفعيل مقاعد خدمات هذا الكود الدائم؛ تواصل مع نوفا"
    ''' <summary>
    ''' FromSqlFailure substitutes this reason when the service reports USER_SEATS_REQUIRE_POINTS.
    ''' IsNoServicesReason, RouteStopMessage and MessageFor all compare against it.
    ''' </summary>
    Public Const PerpetualNoServicesReason As String = "PERPETUAL_NO_SERVICES"
    Public Const PerpetualNoServicesMessage As String = "هذه الشركة بكود دائم بلا خدمات؛ تُضاف الخدمات من مركز التفعيل"

    ''' <summary>أقل فاصل بين مزامنتين لاتصال واحد.</summary>
    Public Shared ReadOnly SyncInterval As TimeSpan = TimeSpan.FromMinutes(5)
    ''' <summary>مهلة قبل فك مقعد مربوط لا يقابله مستخدم مفعّل.</summary>
    Public Shared ReadOnly OrphanGrace As TimeSpan = TimeSpan.FromMinutes(10)
    ''' <summary>
    ''' syncGate guards lastSync. lastSync maps each connection string, compared ordinally and so
    ''' case-sensitively, to the UTC time its last sync was started.
    ''' </summary>
    Private Shared ReadOnly syncGate As New Object()
    Private Shared ReadOnly lastSync As New Dictionary(Of String, Date)(StringComparer.Ordinal)

    ''' <summary>عمر الجواب المعتمد للكود الدائم قبل أن يُعاد الاستعلام عنه.</summary>
    Public Shared ReadOnly PerpetualRecheck As TimeSpan = TimeSpan.FromMinutes(5)

    ''' <summary>
    ''' perpetualGate guards perpetualKey, perpetualAllowed, perpetualAskedUtc and perpetualReason
    ''' as one unit. The cached answer is valid only for the transport whose key equals
    ''' perpetualKey.
    ''' </summary>
    Private Shared ReadOnly perpetualGate As New Object()
    Private Shared perpetualKey As String
    ''' <summary>
    ''' Nothing here means no decisive answer has been received yet for perpetualKey. True means
    ''' allowed and False means refused.
    ''' </summary>
    Private Shared perpetualAllowed As Boolean?
    ''' <summary>مدة الانتظار قبل إعادة السؤال عن كود دائم لم يصل له جواب بعد.</summary>
    Public Shared ReadOnly PerpetualRetryUnknown As TimeSpan = TimeSpan.FromMinutes(1)
    ''' <summary>
    ''' MinValue makes the first age check in PerpetualConfirmed always exceed both PerpetualRecheck
    ''' and PerpetualRetryUnknown.
    ''' </summary>
    Private Shared perpetualAskedUtc As Date = Date.MinValue
    ''' <summary>سبب آخر جواب معتمد للشركة ذات الكود الدائم.</summary>
    Private Shared perpetualReason As String = ""

    ''' <summary>وسيط بديل للاختبار؛ فارغ في الإنتاج فتُستخدم الخدمة الحقيقية.</summary>
    Public Shared Property TestTransport As ISilaWebSeatTransport

    ''' <summary>يُطلق عند وصول قرار جديد لمقاعد الكود الدائم.</summary>
    Friend Shared Event PerpetualServicesDecisionChanged As EventHandler

    ''' <summary>
    ''' Private constructor: every member is shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The order of checks fixes the route. A test transport wins, then an unavailable service
    ''' gives NotVelrato, then cloud, then the license route. Every call except the test case builds
    ''' a new transport object.
    ''' </summary>
    Public Shared Function CurrentTransport() As ISilaWebSeatTransport
        Dim forced As ISilaWebSeatTransport = TestTransport
        If forced IsNot Nothing Then Return forced
        ' When the service is not available, the NotVelrato route is returned with no seats.
        If Not SilaWebAvailability.IsAvailable Then Return New VelratoWebNoSeatTransport(VelratoWebSeatRoute.NotVelrato)

        ' If the cloud runtime is not ready it throws InvalidOperationException. Only that
        ' exception is caught, and the decision falls through to the license checks.
        Try
            If SilaCloudRuntime.UsesManagedEntitlement Then Return New VelratoWebCloudSeatTransport
        Catch ex As InvalidOperationException
            Trace.WriteLine("Cloud route not ready for user seats.")
        End Try

        ' When no license work is captured (lic is Nothing), both route tests fail and the result
        ' is the Legacy no-seat transport.
        Dim lic As SilaLicenseWork = SilaActivationRuntime.CaptureLicenseWork()

        If lic IsNot Nothing AndAlso lic.Route = SilaLicenseRoute.Grouped Then Return New VelratoWebGroupedSeatTransport
        ' نظام قديم له ترخيص مقاعد دائم.
        If lic IsNot Nothing AndAlso lic.Route = SilaLicenseRoute.Legacy AndAlso SilaActivationRuntime.HasPerpetualSeatLicense() Then
            Return New VelratoWebPerpetualSeatTransport
        End If
        ' نظام قديم بلا ترخيص مقاعد.
        Return New VelratoWebNoSeatTransport(VelratoWebSeatRoute.Legacy)
    End Function

    ''' <summary>
    ''' Builds a whole transport only to read its route, so each call repeats the checks in
    ''' CurrentTransport.
    ''' </summary>
    Public Shared Function CurrentRoute() As VelratoWebSeatRoute
        Return CurrentTransport().Route
    End Function

    ''' <summary>هل المسار مسار مقاعد؟</summary>
    Public Shared Function IsPointsRoute(route As VelratoWebSeatRoute) As Boolean
        ' Legacy and NotVelrato are the non-seat routes.
        Return route = VelratoWebSeatRoute.Grouped OrElse route = VelratoWebSeatRoute.Cloud OrElse route = VelratoWebSeatRoute.Perpetual
    End Function

    ''' <summary>هل يسمح المسار الحالي بدخول الويب؟ المسار الدائم يتبع قرار مركز التفعيل.</summary>
    Public Shared Function RouteAllowsWeb() As Boolean
        ' Grouped and Cloud allow web outright. Perpetual may call the service through
        ' PerpetualConfirmed. Legacy and NotVelrato return False.
        Dim tr As ISilaWebSeatTransport = CurrentTransport()
        Select Case tr.Route
            Case VelratoWebSeatRoute.Grouped, VelratoWebSeatRoute.Cloud
                Return True
            Case VelratoWebSeatRoute.Perpetual
                Return PerpetualConfirmed(tr)
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' A real perpetual transport supplies its own IdentityKey. Any other transport reporting the
    ''' Perpetual route, such as a test double, gets a key from its object identity hash, so each
    ''' instance has its own cache slot.
    ''' </summary>
    Private Shared Function PerpetualKeyOf(transport As ISilaWebSeatTransport) As String
        Dim perpetual As VelratoWebPerpetualSeatTransport = TryCast(transport, VelratoWebPerpetualSeatTransport)
        Return If(perpetual IsNot Nothing, perpetual.IdentityKey, "test|" & System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(transport).ToString(CultureInfo.InvariantCulture))
    End Function

    ''' <summary>مفتاح الحفظ: بصمة SHA-256 للكود بدل الكود نفسه.</summary>
    Private Shared Function PerpetualStoreKey(key As String) As String
        ' Keys starting with "perpetual|" are hashed using only the text after the last pipe, and
        ' any other key is hashed whole. For example, "perpetual|a|CODE" hashes "CODE" and yields
        ' 64 uppercase hex characters with the dashes removed.
        Dim marker As Integer = key.LastIndexOf("|"c)
        Dim code As String = If(marker >= 0 AndAlso key.StartsWith("perpetual|", StringComparison.Ordinal), key.Substring(marker + 1), key)
        Using hash As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
            Return BitConverter.ToString(hash.ComputeHash(Text.Encoding.UTF8.GetBytes(code))).Replace("-", "")
        End Using
    End Function

    ''' <summary>يسجل جواب الخدمة للكود الدائم في الذاكرة وفي المخزن.</summary>
    Friend Shared Sub NotePerpetualAnswer(transport As ISilaWebSeatTransport, result As VelratoWebSeatResult)
        ' Ignores calls for other routes and null results, so callers can pass every acquire or
        ' status result here without checking the route first.
        If transport Is Nothing OrElse transport.Route <> VelratoWebSeatRoute.Perpetual OrElse result Is Nothing Then Return
        Dim key As String = PerpetualKeyOf(transport)
        Dim writeAllowed As Boolean? = Nothing
        Dim writeReason As String = Nothing
        SyncLock perpetualGate
            ' A different key means a different code or transport. The old decision is dropped so
            ' it is never reported for the new key.
            If perpetualKey <> key Then
                perpetualKey = key
                perpetualAllowed = New Boolean?
                perpetualReason = ""
            End If
            ' The time is stamped on every answer, including undecisive ones such as UNAVAILABLE.
            ' PerpetualConfirmed therefore waits PerpetualRetryUnknown before asking again after a
            ' failed call.
            perpetualAskedUtc = Date.UtcNow
            ' SEATS_EXHAUSTED counts as allowed: the service answered about seats for this code,
            ' and only the count ran out.
            If result.Succeeded OrElse result.Code = "SEATS_EXHAUSTED" Then
                perpetualAllowed = True
                perpetualReason = ""
                writeAllowed = True
                writeReason = ""
            ElseIf result.Code = "LEGACY" OrElse result.Code = "DENIED" OrElse result.Code = "NOT_INSTALLED" OrElse result.Code = "NOT_VELRATO" Then
                perpetualAllowed = False
                perpetualReason = If(result.Reason, "")
                writeAllowed = False
                writeReason = If(result.Reason, "")
            End If
        End SyncLock
        ' The store write and the event run after the lock is released, so storage I/O and handler
        ' code never run while perpetualGate is held. The event fires on every decisive answer,
        ' even one equal to the previous decision.
        If writeAllowed.HasValue Then
            VelratoWebPerpetualDecisionStore.Write(PerpetualStoreKey(key), writeAllowed.Value, If(writeReason, ""))
            Try
                ' A failing subscriber is only traced, by exception type name, so the seat
                ' operation that reported the answer still completes.
                RaiseEvent PerpetualServicesDecisionChanged(Nothing, EventArgs.Empty)
            Catch ex As Exception
                Trace.TraceWarning("Services presentation notification failed: " & ex.GetType().Name)
            End Try
        End If
    End Sub

    ''' <summary>آخر قرار معتمد من الذاكرة أو من المخزن.</summary>
    Friend Shared Function CachedPerpetualServicesAllowed() As Boolean
        ' Never calls the service. It uses the in-memory answer for the current key if there is
        ' one, otherwise the persisted one, and returns False when neither exists or the route is
        ' not Perpetual.
        Dim tr As ISilaWebSeatTransport = CurrentTransport()
        If tr Is Nothing OrElse tr.Route <> VelratoWebSeatRoute.Perpetual Then Return False
        Dim key As String = PerpetualKeyOf(tr)
        SyncLock perpetualGate
            If perpetualKey = key AndAlso perpetualAllowed.HasValue Then Return perpetualAllowed.Value
        End SyncLock
        Return PersistedDecision(key)
    End Function

    ''' <summary>
    ''' Three reasons count as "no services": the substituted perpetual reason, the raw points
    ''' reason and EXPIRED.
    ''' </summary>
    Friend Shared Function IsNoServicesReason(reason As String) As Boolean
        Return reason = PerpetualNoServicesReason OrElse reason = "USER_SEATS_REQUIRE_POINTS" OrElse reason = "EXPIRED"
    End Function

    ''' <summary>صواب إن سُمح بالخدمات، وخطأ إن كان الرفض بسبب «بلا خدمات»، وإلا لا قرار.</summary>
    Friend Shared Function ShellServicesDecision() As Boolean?
        ' Three-state result: True when allowed, False only for a refusal whose reason is a
        ' no-services reason, and Nothing for other refusals, for no decision, or for
        ' non-perpetual routes.
        Dim tr As ISilaWebSeatTransport = CurrentTransport()
        If tr Is Nothing OrElse tr.Route <> VelratoWebSeatRoute.Perpetual Then Return Nothing
        Dim key As String = PerpetualKeyOf(tr)
        Dim answer As Boolean? = Nothing
        Dim reason As String = ""
        SyncLock perpetualGate
            If perpetualKey = key AndAlso perpetualAllowed.HasValue Then
                answer = perpetualAllowed
                reason = If(perpetualReason, "")
            End If
        End SyncLock
        ' Falls back to the persisted decision and reason when memory has nothing for this key.
        If Not answer.HasValue Then VelratoWebPerpetualDecisionStore.Read(PerpetualStoreKey(key), answer, reason)
        If Not answer.HasValue Then Return Nothing
        If answer.Value Then Return True
        If IsNoServicesReason(reason) Then Return False
        Return Nothing
    End Function

    ''' <summary>قرار الخدمة للكود الدائم، ويُعاد السؤال عنه بعد انقضاء عمره.</summary>
    Private Shared Function PerpetualConfirmed(transport As ISilaWebSeatTransport) As Boolean
        ' The first test returns a fresh decisive answer. For example, one cached 3 minutes ago is
        ' reused, and at 6 minutes the service is asked again. The second test means no decision
        ' arrived: within a minute of the last ask the persisted decision is used, and after that
        ' the service is asked.
        Dim key As String = PerpetualKeyOf(transport)
        SyncLock perpetualGate
            If perpetualKey = key AndAlso perpetualAllowed.HasValue AndAlso Date.UtcNow - perpetualAskedUtc < PerpetualRecheck Then Return perpetualAllowed.Value
            If perpetualKey = key AndAlso Not perpetualAllowed.HasValue AndAlso Date.UtcNow - perpetualAskedUtc < PerpetualRetryUnknown Then Return PersistedDecision(key)
        End SyncLock
        ' The service call runs outside the lock, so the lock is not held during the network round
        ' trip. Two threads can therefore both ask at the same moment.
        NotePerpetualAnswer(transport, transport.Execute("status", Nothing, Nothing))
        SyncLock perpetualGate
            ' If the fresh answer was not decisive, the persisted decision is returned instead.
            If perpetualKey = key AndAlso perpetualAllowed.HasValue Then Return perpetualAllowed.Value
            Return PersistedDecision(key)
        End SyncLock
    End Function

    ''' <summary>القرار المحفوظ في المخزن.</summary>
    Private Shared Function PersistedDecision(key As String) As Boolean
        Dim answer As Boolean? = Nothing
        Dim reason As String = Nothing
        VelratoWebPerpetualDecisionStore.Read(PerpetualStoreKey(key), answer, reason)
        Return answer.HasValue AndAlso answer.Value
    End Function

    ''' <summary>رسالة الإيقاف التي تُعرض في شاشة المقاعد.</summary>
    Public Shared Function RouteStopMessage() As String
        ' Order for the perpetual route: memory for this key, then the store. No decision gives
        ' the unconfirmed text, allowed gives LegacyMessage, the no-services reason gets its own
        ' text, and any other reason goes through MessageFor's DENIED texts.
        Dim tr As ISilaWebSeatTransport = CurrentTransport()
        If tr.Route = VelratoWebSeatRoute.Perpetual Then
            Dim key As String = PerpetualKeyOf(tr)
            Dim answer As Boolean? = Nothing
            Dim reason As String = ""
            SyncLock perpetualGate
                If perpetualKey = key Then
                    answer = perpetualAllowed
                    reason = If(perpetualReason, "")
                End If
            End SyncLock
            ' The store is also read when memory matches the key but still holds no decision.
            If Not answer.HasValue Then VelratoWebPerpetualDecisionStore.Read(PerpetualStoreKey(key), answer, reason)
            If Not answer.HasValue Then Return PerpetualUnconfirmedMessage
            If answer.Value Then Return LegacyMessage
            If reason = PerpetualNoServicesReason Then Return PerpetualNoServicesMessage
            ' Wrapping the reason as a DENIED result reuses MessageFor's per-reason texts. An
            ' unrecognised reason gets MessageFor's generic refusal text.
            If reason.Length > 0 Then Return MessageFor(VelratoWebSeatResult.Failure("DENIED", reason))
            Return PerpetualRefusedMessage
        End If
        Return LegacyMessage
    End Function

    ''' <summary>يصفّر القرار المحفوظ في الذاكرة.</summary>
    Public Shared Sub ResetPerpetualAnswer()
        SyncLock perpetualGate
            perpetualKey = Nothing
            perpetualAllowed = New Boolean?
            perpetualAskedUtc = Date.MinValue
            perpetualReason = ""
        End SyncLock
    End Sub

    ''' <summary>
    ''' These strings are written to Settings.SeatsRoute. Sync and MarkWebRoute also write "legacy"
    ''' and "unavailable" directly. NotVelrato and any unlisted value map to "not_velrato".
    ''' </summary>
    Public Shared Function RouteName(route As VelratoWebSeatRoute) As String
        Select Case route
            Case VelratoWebSeatRoute.Grouped : Return "grouped"
            Case VelratoWebSeatRoute.Cloud : Return "cloud"
            Case VelratoWebSeatRoute.Perpetual : Return "perpetual"
            Case VelratoWebSeatRoute.Legacy : Return "legacy"
            Case Else : Return "not_velrato"
        End Select
    End Function

    ''' <summary>
    ''' Any kind other than AiKind, including Nothing, gets the web caption.
    ''' </summary>
    Public Shared Function KindCaption(kind As String) As String
        Return If(kind = AiKind, "نوفا AI", "نوفا ويب")
    End Function

    ''' <summary>
    ''' Example: total 3, assigned 3, holders {"A", "", "B"}. The blank is dropped, leaving 2 names
    ''' and elsewhere = 1, so the text reads "يشغلها A، B و1 في شركة أخرى". With no names it says
    ''' the seats are held by other businesses.
    ''' </summary>
    Public Shared Function ExhaustedMessage(kind As String, total As Integer, assigned As Integer, Optional holders As IList(Of String) = Nothing) As String
        Dim caption As String = KindCaption(kind)
        Dim where As String
        ' Zero or negative totals mean the subscription has no seat of this kind at all, so the
        ' holder wording is skipped.
        If total <= 0 Then
            Return "لا يوجد مقعد " & caption & " في اشتراك هذه الشركة. أضف مقعدًا من مركز التفعيل."
        End If

        ' أسماء حاملي المقاعد في هذه الشركة، والباقي يُذكر عددًا.
        Dim hs As IList(Of String) = If(holders, New List(Of String))
        ' Blank or whitespace names are removed before counting, so they are neither listed nor
        ' subtracted from assigned.
        Dim names As List(Of String) = hs.Where(Function(n) Not String.IsNullOrWhiteSpace(n)).ToList()
        ' Clamped at zero in case more local names are listed than the assigned count reported.
        Dim elsewhere As Integer = Math.Max(0, assigned - names.Count)
        If names.Count = 0 Then
            where = If(total = 1, "يشغله مستخدم في شركة أخرى", "تشغلها شركات أخرى من الاشتراك")
        Else
            where = (If(total = 1, "يشغله ", "يشغلها ")) & String.Join("، ", names) & If(elsewhere > 0, " و" & elsewhere.ToString(CultureInfo.InvariantCulture) & " في شركة أخرى", "")
        End If

        ' The singular instruction is used only when exactly one seat exists and exactly one named
        ' local user holds it. Otherwise the user is asked to turn one of them off.
        Return "لديك " & total.ToString(CultureInfo.InvariantCulture) & " مقعد " & caption & " فقط، " & where & ". " & If(total = 1 AndAlso names.Count = 1, "أطفئه", "أطفئ أحدهم") & " أو أضف مقعدًا من مركز التفعيل."
    End Function

    ''' <summary>
    ''' Returns "" for Nothing and for codes with no message, such as OK or ACQUIRED, so callers can
    ''' display the result without checking success.
    ''' </summary>
    Public Shared Function MessageFor(result As VelratoWebSeatResult) As String
        If result Is Nothing Then Return ""
        Select Case result.Code
            ' Passes no holder names, so this text only mentions counts. RefusalMessage builds the
            ' variant with local names.
            Case "SEATS_EXHAUSTED" : Return ExhaustedMessage(result.Kind, Math.Max(0, result.KindTotal), Math.Max(0, result.KindAssigned), Nothing)
            Case "LEGACY" : Return If(result.Reason = PerpetualNoServicesReason, PerpetualNoServicesMessage, LegacyMessage)
            Case "NOT_VELRATO" : Return "نوفا ويب متاح في نظام نوفا فقط"
            Case "NOT_INSTALLED" : Return "مقاعد نوفا ويب ونوفا AI غير متاحة بعد في خدمة التفعيل. أعد المحاولة لاحقًا أو تواصل مع نوفا."
            Case "UNAVAILABLE" : Return "تعذر الاتصال بخدمة التفعيل للتحقق من المقاعد. تحقق من الإنترنت ثم أعد المحاولة."
            Case "INVALID" : Return "طلب مقعد غير صالح. أعد فتح الشاشة ثم حاول مرة أخرى."
            Case "DENIED"
                Select Case result.Reason
                    Case "EXPIRED" : Return "انتهى اشتراك هذه الشركة، فلا يُربط مقعد جديد. جدّد الاشتراك ثم أعد المحاولة."
                    Case "NOT_STARTED" : Return "اشتراك هذه الشركة لم يبدأ بعد، فلا يُربط مقعد جديد."
                    Case "SUSPENDED", "REVOKED" : Return "اشتراك هذه الشركة موقوف، فلا يُربط مقعد جديد. تواصل مع نوفا."
                    Case "DEVICE_BLOCKED", "DEVICE_DEACTIVATED", "DEVICE_NOT_REGISTERED" : Return "هذا الجهاز غير مفعّل في الاشتراك. فعّل الجهاز بكود من الاشتراك ثم أعد المحاولة."
                    Case "BUSINESS_NOT_COVERED" : Return "هذه الشركة غير مضافة إلى الاشتراك. أضفها من مركز التفعيل."
                    Case Else : Return "رفضت خدمة التفعيل ربط المقعد. تواصل مع نوفا."
                End Select
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' No error numbers means a plain connection failure. Error 2812 is checked first and wins over
    ''' anything in the server message.
    ''' </summary>
    Public Shared Function FromSqlFailure(numbers As IList(Of Integer), serverMessage As String) As VelratoWebSeatResult
        If numbers Is Nothing OrElse numbers.Count = 0 Then Return VelratoWebSeatResult.Failure("UNAVAILABLE", "")
        If numbers.Contains(2812) Then Return VelratoWebSeatResult.Failure("NOT_INSTALLED", "")

        Dim reason As String = ""
        Dim parts As String() = New String(-1) {}
        ' Only messages starting with the ordinal, case-sensitive prefix are parsed. The remainder
        ' is split on pipes, and its first part becomes the reason.
        If serverMessage IsNot Nothing AndAlso serverMessage.StartsWith("VELRATO:", StringComparison.Ordinal) Then
            parts = serverMessage.Substring(5).Trim().Split("|"c)
            reason = parts(0).Trim()
        End If

        ' Both error number 51203 and the exhausted reason are required. Kind, total and assigned
        ' are filled only when at least four parts exist, and a part that does not parse leaves 0
        ' in its place.
        If numbers.Contains(51203) AndAlso reason = "SEATS_EXHAUSTED" Then
            Dim exhaustedResult As New VelratoWebSeatResult() With {.Code = "SEATS_EXHAUSTED", .Reason = reason, .KindFree = 0}
            If parts.Length >= 4 Then
                exhaustedResult.Kind = NormalizeKind(parts(1).Trim())
                Dim total As Integer = 0
                Dim assigned As Integer = 0
                Integer.TryParse(parts(2).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, total)
                Integer.TryParse(parts(3).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, assigned)
                exhaustedResult.KindTotal = total
                exhaustedResult.KindAssigned = assigned
            End If
            Return exhaustedResult
        End If

        ' The checks run in order. Invalid-request reasons become INVALID. The points reason
        ' becomes LEGACY with the substituted no-services reason. A non-empty reason with number
        ' 51205 or 51202 becomes DENIED. Everything else is UNAVAILABLE with an empty reason.
        If reason = "INVALID_USER_SEAT_REQUEST" OrElse reason = "UNSUPPORTED_PROTOCOL" Then Return VelratoWebSeatResult.Failure("INVALID", reason)
        If reason = "USER_SEATS_REQUIRE_POINTS" Then Return VelratoWebSeatResult.Failure("LEGACY", PerpetualNoServicesReason)
        If reason <> "" AndAlso (numbers.Contains(51205) OrElse numbers.Contains(51202)) Then Return VelratoWebSeatResult.Failure("DENIED", reason)
        Return VelratoWebSeatResult.Failure("UNAVAILABLE", "")
    End Function

    ''' <summary>
    ''' Matches "AiUser" or "Bot" case-insensitively to AiKind. Any other value, including Nothing
    ''' or "", becomes WebKind.
    ''' </summary>
    Private Shared Function NormalizeKind(kind As String) As String
        Return If(String.Equals(kind, "AiUser", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(kind, AiKind, StringComparison.OrdinalIgnoreCase), AiKind, WebKind)
    End Function

    ''' <summary>تفسير أخطاء خدمة السحابة؛ الحالة 404 تعني أن خدمة المقاعد غير مثبتة.</summary>
    Public Shared Function FromCloudFailure(statusCode As Integer, serverCode As String) As VelratoWebSeatResult
        ' A 404 status or the explicit not-installed code both mean NOT_INSTALLED. An unrecognised
        ' server code is kept as the reason of UNAVAILABLE.
        Dim code As String = If(serverCode, "")
        If statusCode = 404 OrElse code = "USER_SEATS_NOT_INSTALLED" Then Return VelratoWebSeatResult.Failure("NOT_INSTALLED", "")
        If code = "USER_SEATS_REQUIRE_POINTS" Then Return VelratoWebSeatResult.Failure("LEGACY", code)
        If code = "USER_SEAT_REQUEST_INVALID" Then Return VelratoWebSeatResult.Failure("INVALID", code)
        Return VelratoWebSeatResult.Failure("UNAVAILABLE", code)
    End Function

    ''' <summary>تحويل رد خدمة السحابة إلى نتيجة مقاعد.</summary>
    Public Shared Function FromCloudReply(reply As VelratoWebCloudSeatReply) As VelratoWebSeatResult
        If reply Is Nothing OrElse String.IsNullOrWhiteSpace(reply.ResultCode) Then Return VelratoWebSeatResult.Failure("UNAVAILABLE", "INVALID_RESPONSE")

        ' The code is trimmed and upper-cased, so " ok" matches OK.
        Dim code As String = reply.ResultCode.Trim().ToUpperInvariant()
        ' Six codes keep their own code and reason. Every other code is routed through
        ' FromSqlFailure with a synthetic error number, 51202 for an invalid request and 51205
        ' otherwise, so cloud refusals share the SQL mapping.
        Dim result As VelratoWebSeatResult = If(code = "OK" OrElse code = "ACQUIRED" OrElse code = "EXISTING" OrElse
                                             code = "RELEASED" OrElse code = "NOT_FOUND" OrElse code = "SEATS_EXHAUSTED",
                                             New VelratoWebSeatResult() With {.Code = code, .Reason = If(reply.Reason, "")},
                                             FromSqlFailure(New List(Of Integer) From {If(code = "INVALID_USER_SEAT_REQUEST", 51202, 51205)}, "VELRATO:" & code))
        ' Counts are copied only when the reply carries them. Otherwise the result keeps the
        ' values the constructor or FromSqlFailure gave it.
        If Not String.IsNullOrWhiteSpace(reply.Kind) Then result.Kind = NormalizeKind(reply.Kind)
        If reply.KindTotal.HasValue Then result.KindTotal = reply.KindTotal.Value
        If reply.KindAssigned.HasValue Then result.KindAssigned = reply.KindAssigned.Value
        If reply.KindFree.HasValue Then result.KindFree = reply.KindFree.Value
        result.RuntimeDecision = If(reply.RuntimeDecision, "")
        If reply.Kinds IsNot Nothing Then
            ' Each entry's Kind is normalised in place, and the same objects from the reply are
            ' added to the result.
            For Each count In reply.Kinds.Where(Function(x) x IsNot Nothing)
                count.Kind = NormalizeKind(count.Kind)
                result.Kinds.Add(count)
            Next
        End If
        If reply.Seats IsNot Nothing Then
            For Each seat In reply.Seats.Where(Function(x) x IsNot Nothing)
                seat.Kind = NormalizeKind(seat.Kind)
                result.Seats.Add(seat)
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns -1 for a missing column or a DBNull value. FreeLine, RecordCounts and Remember treat
    ''' a negative count as unknown.
    ''' </summary>
    Private Shared Function IntOf(row As DataRow, name As String) As Integer
        If Not row.Table.Columns.Contains(name) OrElse IsDBNull(row(name)) Then Return -1
        Return Convert.ToInt32(row(name), CultureInfo.InvariantCulture)
    End Function

    Public Shared Function ParseDataSet(action As String, data As DataSet) As VelratoWebSeatResult
        ' Exactly one row is required in the first table. An empty set or several rows are treated
        ' as an invalid response.
        If data Is Nothing OrElse data.Tables.Count = 0 OrElse data.Tables(0).Rows.Count <> 1 Then Return VelratoWebSeatResult.Failure("UNAVAILABLE", "INVALID_RESPONSE")
        Dim row As DataRow = data.Tables(0).Rows(0)
        Dim result As New VelratoWebSeatResult() With {.Code = Convert.ToString(row("ResultCode")).Trim().ToUpperInvariant()}
        If row.Table.Columns.Contains("Kind") AndAlso Not IsDBNull(row("Kind")) Then result.Kind = NormalizeKind(Convert.ToString(row("Kind")))
        result.KindTotal = IntOf(row, "KindTotal")
        result.KindAssigned = IntOf(row, "KindAssigned")
        result.KindFree = IntOf(row, "KindFree")
        If row.Table.Columns.Contains("RuntimeDecision") AndAlso Not IsDBNull(row("RuntimeDecision")) Then result.RuntimeDecision = Convert.ToString(row("RuntimeDecision"))
        ' Per-kind counts (second table) and seat rows (third table) are read only for the status
        ' action. Acquire and release replies carry just the summary row.
        If action = "status" Then
            If data.Tables.Count >= 2 Then
                For Each kindRow As DataRow In data.Tables(1).Rows
                    ' Counts here are clamped to zero, so a missing column becomes 0, unlike the
                    ' -1 kept in the summary row.
                    result.Kinds.Add(New VelratoWebSeatKindCount() With {.Kind = NormalizeKind(Convert.ToString(kindRow("Kind"))), .Total = Math.Max(0, IntOf(kindRow, "Total")), .Assigned = Math.Max(0, IntOf(kindRow, "Assigned")), .Free = Math.Max(0, IntOf(kindRow, "Free"))})
                Next
            End If
            If data.Tables.Count >= 3 Then
                For Each seatRow As DataRow In data.Tables(2).Rows
                    ' SeatStatus defaults to "Active" when the column is missing or null. SinceUtc
                    ' is only marked as UTC, not converted. A missing SinceUtc stays Nothing, and
                    ' Sync's orphan pass then releases the seat without waiting out the grace
                    ' period.
                    result.Seats.Add(New VelratoWebSeatEntry() With {.Kind = NormalizeKind(Convert.ToString(seatRow("Kind"))), .UserNo = Convert.ToInt32(seatRow("UserNo"), CultureInfo.InvariantCulture), .SeatStatus = If(seatRow.Table.Columns.Contains("SeatStatus") AndAlso Not IsDBNull(seatRow("SeatStatus")), Convert.ToString(seatRow("SeatStatus")), "Active"), .SinceUtc = If(seatRow.Table.Columns.Contains("SinceUtc") AndAlso Not IsDBNull(seatRow("SinceUtc")), New Date?(Date.SpecifyKind(Convert.ToDateTime(seatRow("SinceUtc"), CultureInfo.InvariantCulture), DateTimeKind.Utc)), CType(Nothing, Date?))})
                Next
            End If
        End If
        ' A row whose result code is not a success is replaced by a generic UNAVAILABLE, so the
        ' row's own code is not passed on.
        Return If(result.Succeeded, result, VelratoWebSeatResult.Failure("UNAVAILABLE", "INVALID_RESPONSE"))
    End Function

    ''' <summary>
    ''' Only Active and Reserved seats count as held. Any other status is treated as no seat during
    ''' Sync.
    ''' </summary>
    Public Shared Function IsUsableSeat(seat As VelratoWebSeatEntry) As Boolean
        Return seat IsNot Nothing AndAlso (String.Equals(seat.SeatStatus, "Active", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(seat.SeatStatus, "Reserved", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>يفعّل دخول المستخدم من الويب بربط مقعد، أو يوقفه ويفك مقعديه.</summary>
    Public Shared Function SetUserWeb(repo As SilaWebRepository, userNo As Long, enabled As Boolean, Optional transport As ISilaWebSeatTransport = Nothing) As String
        ' Checks run in this order: null repository, a user number that fits in Integer (the
        ' transport takes Integer), then administrator rights.
        If repo Is Nothing Then Throw New ArgumentNullException(NameOf(repo))
        If userNo <= 0 OrElse userNo > Integer.MaxValue Then Throw New ArgumentException("اختر مستخدمًا حقيقيًا؛ المسؤول الافتراضي لا يدخل من الويب")
        If Not repo.CanAdminister() Then Throw New UnauthorizedAccessException("لا تملك صلاحية إدارة نوفا ويب")
        ' The transport is resolved once, so the acquire and any compensating release go through
        ' the same object.
        transport = If(transport, CurrentTransport())
        Dim id As Integer = CInt(userNo)
        If enabled Then
            ' Only NotVelrato and Legacy are refused here; every other route, perpetual included,
            ' goes on and the service decides.
            RequirePointsRoute(transport)
            ' The seat is acquired before any database write. The answer is also recorded as a
            ' perpetual decision, so a success or refusal here refreshes that cache.
            Dim acquire As VelratoWebSeatResult = transport.Execute("acquire", WebKind, id)
            NotePerpetualAnswer(transport, acquire)
            If Not acquire.Succeeded Then Throw New InvalidOperationException(RefusalMessage(repo, acquire))
            ' If either database write fails after the seat was acquired, the seat is released and
            ' the exception rethrown. The release result is not checked.
            Try
                repo.SetUserAccess(userNo, True)
                repo.MarkUserSeat(userNo, WebKind)
            Catch
                transport.Execute("release", WebKind, id)
                Throw
            End Try
            ' RecordCounts opens its own connection and swallows SqlException, so a failed summary
            ' write does not undo the enabled user.
            RecordCounts(repo.ConnectionString, transport.Route, acquire)
            Return "سُمح للمستخدم " & userNo.ToString(CultureInfo.InvariantCulture) & " بالدخول من الويب. " & FreeLine(acquire)
        End If

        ' The access flag is cleared first on every route. Non-seat routes stop here without
        ' calling the service.
        repo.SetUserAccess(userNo, False)
        If Not IsPointsRoute(transport.Route) Then Return "أُوقف دخول المستخدم " & userNo.ToString(CultureInfo.InvariantCulture) & " من الويب وأُغلقت جلساته."

        ' يُفك مقعد الذكاء الاصطناعي أولًا ثم مقعد الويب.
        Dim ai As VelratoWebSeatResult = transport.Execute("release", AiKind, id)
        ' Each release updates the summary only if it succeeded. When either fails, the message
        ' says the seat will be freed later, which Sync's orphan pass does once the user is no
        ' longer enabled and OrphanGrace has passed.
        If ai.Succeeded Then RecordCounts(repo.ConnectionString, transport.Route, ai)
        Dim web As VelratoWebSeatResult = transport.Execute("release", WebKind, id)
        If web.Succeeded Then RecordCounts(repo.ConnectionString, transport.Route, web)

        Return "أُوقف دخول المستخدم " & userNo.ToString(CultureInfo.InvariantCulture) & " من الويب وأُغلقت جلساته. " & If(web.Succeeded AndAlso ai.Succeeded, "أصبح مقعده متاحًا لمستخدم آخر.", "تعذر فك المقعد الآن؛ سيُفك تلقائيًا في المزامنة التالية.")
    End Function

    Public Shared Function SetUserAi(repo As SilaWebRepository, userNo As Long, enabled As Boolean, Optional transport As ISilaWebSeatTransport = Nothing) As String
        If repo Is Nothing Then Throw New ArgumentNullException(NameOf(repo))
        If userNo <= 0 OrElse userNo > Integer.MaxValue Then Throw New ArgumentException("اختر مستخدمًا حقيقيًا؛ المسؤول الافتراضي لا يدخل من الويب")
        If Not repo.CanAdminister() Then Throw New UnauthorizedAccessException("لا تملك صلاحية إدارة نوفا ويب")
        transport = If(transport, CurrentTransport())
        Dim id As Integer = CInt(userNo)
        If enabled Then
            RequirePointsRoute(transport)
            ' AI needs the web flag already set, so the AI seat is never requested for a user
            ' without web access.
            If Not repo.IsUserWebEnabled(userNo) Then Throw New InvalidOperationException("فعّل «نوفا ويب» للمستخدم أولًا؛ نوفا AI يعمل من داخل نوفا ويب ويحتاج مقعد نوفا ويب.")
            ' The same acquire, record and compensate sequence as SetUserWeb, applied to the AI
            ' seat and the AI access flag.
            Dim acquire As VelratoWebSeatResult = transport.Execute("acquire", AiKind, id)
            NotePerpetualAnswer(transport, acquire)
            If Not acquire.Succeeded Then Throw New InvalidOperationException(RefusalMessage(repo, acquire))
            Try
                repo.SetUserAiAccess(userNo, True)
                repo.MarkUserSeat(userNo, AiKind)
            Catch
                transport.Execute("release", AiKind, id)
                Throw
            End Try
            RecordCounts(repo.ConnectionString, transport.Route, acquire)
            Return "فُعّل نوفا AI للمستخدم " & userNo.ToString(CultureInfo.InvariantCulture) & ". " & FreeLine(acquire)
        End If

        ' Disabling AI leaves the web flag and the web seat untouched.
        repo.SetUserAiAccess(userNo, False)
        If Not IsPointsRoute(transport.Route) Then Return "أُوقف نوفا AI للمستخدم " & userNo.ToString(CultureInfo.InvariantCulture) & "."
        ' يُفك مقعد الذكاء الاصطناعي وحده ويبقى مقعد الويب.
        Dim result As VelratoWebSeatResult = transport.Execute("release", AiKind, id)
        If result.Succeeded Then RecordCounts(repo.ConnectionString, transport.Route, result)
        Return "أُوقف نوفا AI للمستخدم " & userNo.ToString(CultureInfo.InvariantCulture) & ". " & If(result.Succeeded, "أصبح مقعده متاحًا لمستخدم آخر.", "تعذر فك المقعد الآن؛ سيُفك تلقائيًا في المزامنة التالية.")
    End Function

    ''' <summary>
    ''' Refusals other than exhausted seats use the result's own message. For exhausted seats, local
    ''' holder names are read from the repository, and a SqlException leaves the list empty so a
    ''' message is still built from the counts.
    ''' </summary>
    Private Shared Function RefusalMessage(repo As SilaWebRepository, result As VelratoWebSeatResult) As String
        If result.Code <> "SEATS_EXHAUSTED" Then Return result.Message
        Dim holders As IList(Of String) = New List(Of String)()
        Try
            holders = repo.SeatHolderNames(result.Kind)
        Catch ex As SqlException
            Trace.WriteLine("Seat holders not read. Number=" & ex.Number.ToString(CultureInfo.InvariantCulture))
        End Try
        Return ExhaustedMessage(result.Kind, Math.Max(0, result.KindTotal), Math.Max(0, result.KindAssigned), holders)
    End Function

    ''' <summary>
    ''' Only NotVelrato and Legacy throw. Grouped, Cloud and Perpetual pass, and the service decides
    ''' for them.
    ''' </summary>
    Private Shared Sub RequirePointsRoute(transport As ISilaWebSeatTransport)
        Select Case transport.Route
            Case VelratoWebSeatRoute.NotVelrato : Throw New UnauthorizedAccessException("نوفا ويب متاح في نظام نوفا فقط")
            Case VelratoWebSeatRoute.Legacy : Throw New InvalidOperationException(LegacyMessage)
        End Select
    End Sub

    ''' <summary>
    ''' Returns "" when the total or free count is unknown (negative). Example: total 5, free 2
    ''' gives "مقاعد نوفا ويب: 5 — متاح: 2.".
    ''' </summary>
    Public Shared Function FreeLine(result As VelratoWebSeatResult) As String
        If result Is Nothing OrElse result.KindTotal < 0 OrElse result.KindFree < 0 Then Return ""
        Return "مقاعد " & KindCaption(result.Kind) & ": " & result.KindTotal.ToString(CultureInfo.InvariantCulture) & " — متاح: " & result.KindFree.ToString(CultureInfo.InvariantCulture) & "."
    End Function

    ''' <summary>
    ''' The time is stored before Sync runs, so a sync that fails or throws still blocks retries for
    ''' SyncInterval. Nothing is returned when the sync is not due, which callers must tell apart
    ''' from a report.
    ''' </summary>
    Public Shared Function SyncIfDue(connection As String) As SyncReport
        SyncLock syncGate
            Dim lastTime As Date
            If lastSync.TryGetValue(connection, lastTime) AndAlso Date.UtcNow - lastTime < SyncInterval Then Return Nothing
            lastSync(connection) = Date.UtcNow
        End SyncLock
        Return Sync(connection, CurrentTransport())
    End Function

    ''' <summary>يمسح مواعيد المزامنة السابقة.</summary>
    Public Shared Sub ResetSchedule()
        SyncLock syncGate
            lastSync.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' COL_LENGTH is NULL for a missing column. The result is 1 only when all three seat columns
    ''' exist, and anything else, including no value, gives False.
    ''' </summary>
    Public Shared Function HasSeatColumns(c As SqlConnection, Optional tx As SqlTransaction = Nothing) As Boolean
        Dim value As Object = VelratoStoreRepository.Scalar(c, tx, "SELECT CASE WHEN COL_LENGTH(N'sila_web.UserAccess',N'AiEnabled') IS NOT NULL AND COL_LENGTH(N'sila_web.UserAccess',N'WebSeatOverflow') IS NOT NULL AND COL_LENGTH(N'sila_web.Settings',N'SeatsWebTotal') IS NOT NULL THEN 1 ELSE 0 END")
        Return value IsNot Nothing AndAlso Convert.ToInt32(value, CultureInfo.InvariantCulture) = 1
    End Function

    ''' <summary>
    ''' Sync needs the web schema and seat columns. It writes the route for non-seat routes, then
    ''' reconciles against one status snapshot and returns counters in SyncReport.
    ''' </summary>
    Public Shared Function Sync(connection As String, transport As ISilaWebSeatTransport) As SyncReport
        Dim report As New SyncReport() With {.Route = transport.Route}
        Using c As New SqlConnection(connection)
            c.Open()
            ' Without the schema nothing is touched and Ran stays False.
            If Not SilaWebRepository.Ready(c, Nothing) OrElse Not HasSeatColumns(c) Then
                report.Message = "حدّث ربط نوفا ويب لتُحسب المقاعد"
                Return report
            End If
            ' NotVelrato returns an empty report and writes no route.
            If transport.Route = VelratoWebSeatRoute.NotVelrato Then Return report
            ' Legacy records only its route and message. User flags are left as they are.
            If Not IsPointsRoute(transport.Route) Then
                WriteRoute(c, "legacy")
                report.Message = LegacyMessage
                Return report
            End If

            ' One status call provides the counts and the seat list. Every later decision in this
            ' pass uses that snapshot plus the local updates made after each acquire or release.
            Dim status As VelratoWebSeatResult = transport.Execute("status", Nothing, Nothing)
            NotePerpetualAnswer(transport, status)
            If Not status.Succeeded Then
                ' On a failed status, LEGACY is recorded as "legacy" and any other failure as
                ' "unavailable". No user flag is changed.
                WriteRoute(c, If(status.Code = "LEGACY", "legacy", "unavailable"))
                report.Message = status.Message
                Return report
            End If
            report.Ran = True
            ' Starts from the status counts per kind. Remember overwrites an entry with the
            ' fresher numbers returned by each acquire or release.
            Dim counts As New Dictionary(Of String, VelratoWebSeatKindCount)(StringComparer.Ordinal)
            For Each kind In status.Kinds
                counts(kind.Kind) = kind
            Next
            ' Keyed by VelratoWebMemorySeatTransport.Key. Only Active and Reserved seats are
            ' included, and later acquires and releases add to or remove from it.
            Dim usable As New Dictionary(Of String, VelratoWebSeatEntry)(StringComparer.Ordinal)
            For Each seat In status.Seats
                If IsUsableSeat(seat) Then usable(VelratoWebMemorySeatTransport.Key(seat.Kind, seat.UserNo)) = seat
            Next

            ' Web is processed before AI. The user table is re-read for each kind, so users whose
            ' web access was removed in the web pass are seen as web-disabled in the AI pass.
            For Each current As String In New String() {WebKind, AiKind}
                Dim flag As String = If(current = WebKind, "WebEnabled", "AiEnabled")
                Dim seatCol As String = If(current = WebKind, "WebSeatUtc", "AiSeatUtc")
                Dim overCol As String = If(current = WebKind, "WebSeatOverflow", "AiSeatOverflow")

                Dim users As DataTable = VelratoStoreRepository.Table(c, Nothing, "SELECT UserNo,WebEnabled,AiEnabled,WebSeatUtc,AiSeatUtc FROM sila_web.UserAccess WHERE UserNo>0 ORDER BY UserNo")
                Dim enabledUsers As New HashSet(Of Integer)()
                For Each row As DataRow In users.Rows
                    Dim userNo As Integer = Convert.ToInt32(row("UserNo"), CultureInfo.InvariantCulture)
                    Dim enabled As Boolean = CBool(row(flag))
                    ' الذكاء الاصطناعي يلزمه دخول الويب.
                    If current = AiKind AndAlso enabled AndAlso Not CBool(row("WebEnabled")) Then
                        ' The AI flag is cleared for a user without web access, and the user is
                        ' then handled as not enabled for AI.
                        VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.UserAccess SET AiEnabled=0,AiSeatUtc=NULL,AiSeatOverflow=0,UpdatedBy=0,UpdatedAt=SYSUTCDATETIME() WHERE UserNo=@u", "@u", userNo)
                        enabled = False
                    End If

                    ' An enabled user falls into one of three cases. A usable seat means the seat
                    ' time is stamped, keeping the first stamp through ISNULL. A seat time without
                    ' a seat means the seat was lost. Neither means a seat is requested.
                    If enabled Then
                        enabledUsers.Add(userNo)
                        If usable.ContainsKey(VelratoWebMemorySeatTransport.Key(current, userNo)) Then
                            VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.UserAccess SET " & seatCol & "=ISNULL(" & seatCol & ",SYSUTCDATETIME())," & overCol & "=0 WHERE UserNo=@u", "@u", userNo)
                        ElseIf Not IsDBNull(row(seatCol)) Then
                            ' كان للمستخدم مقعد ففقده: يُوقف.
                            If current = WebKind Then
                                ' Losing the web seat clears both flags and revokes every open
                                ' session. A held AI seat is released now instead of waiting for
                                ' the orphan pass.
                                VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.UserAccess SET WebEnabled=0,AiEnabled=0,WebSeatUtc=NULL,AiSeatUtc=NULL,WebSeatOverflow=0,AiSeatOverflow=0,UpdatedBy=0,UpdatedAt=SYSUTCDATETIME() WHERE UserNo=@u", "@u", userNo)
                                VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.Session SET RevokedUtc=SYSUTCDATETIME(),RevokedBy=0 WHERE UserNo=@u AND RevokedUtc IS NULL", "@u", userNo)
                                Dim aiKey As String = VelratoWebMemorySeatTransport.Key(AiKind, userNo)
                                If usable.ContainsKey(aiKey) Then
                                    Dim freed As VelratoWebSeatResult = transport.Execute("release", AiKind, userNo)
                                    ' Both statements after Then belong to the single-line If, so
                                    ' the count update and the removal happen only on a successful
                                    ' release.
                                    If freed.Succeeded Then Remember(counts, freed) : usable.Remove(aiKey)
                                End If
                            Else
                                VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.UserAccess SET AiEnabled=0,AiSeatUtc=NULL,AiSeatOverflow=0,UpdatedBy=0,UpdatedAt=SYSUTCDATETIME() WHERE UserNo=@u", "@u", userNo)
                            End If
                            ' Audit rows use actor 0 and name the lost kind.
                            VelratoStoreRepository.Exec(c, Nothing, "INSERT sila_web.Audit(Actor,Action,EntityID) VALUES(0,@a,@id)", "@a", If(current = WebKind, "seat_lost_web", "seat_lost_ai"), "@id", userNo.ToString(CultureInfo.InvariantCulture))
                            ' The user is dropped from the enabled set, so the orphan pass treats
                            ' any seat still held for them as an orphan.
                            enabledUsers.Remove(userNo)
                            report.Disabled += 1
                        Else
                            ' An acquire failure other than exhausted seats, such as UNAVAILABLE,
                            ' leaves the user enabled with no seat time, so the next sync tries
                            ' again.
                            Dim acquire As VelratoWebSeatResult = transport.Execute("acquire", current, userNo)
                            If acquire.Succeeded Then
                                Remember(counts, acquire)
                                ' The new seat is added locally with the current time, so later
                                ' checks in this pass see it as held.
                                usable(VelratoWebMemorySeatTransport.Key(current, userNo)) = New VelratoWebSeatEntry() With {.Kind = current, .UserNo = userNo, .SinceUtc = Date.UtcNow}
                                VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.UserAccess SET " & seatCol & "=SYSUTCDATETIME()," & overCol & "=0 WHERE UserNo=@u", "@u", userNo)
                                report.Acquired += 1
                            ElseIf acquire.Code = "SEATS_EXHAUSTED" Then
                                ' لا مقعد متاح: يُوقف المستخدم، وإيقاف الويب يوقف الذكاء الاصطناعي معه.
                                Remember(counts, acquire)
                                ' Same disabling as a lost seat, but logged as seat_none. Those
                                ' rows feed the Overflow count below.
                                If current = WebKind Then
                                    VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.UserAccess SET WebEnabled=0,AiEnabled=0,WebSeatUtc=NULL,AiSeatUtc=NULL,WebSeatOverflow=0,AiSeatOverflow=0,UpdatedBy=0,UpdatedAt=SYSUTCDATETIME() WHERE UserNo=@u", "@u", userNo)
                                    VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.Session SET RevokedUtc=SYSUTCDATETIME(),RevokedBy=0 WHERE UserNo=@u AND RevokedUtc IS NULL", "@u", userNo)
                                    Dim aiKey As String = VelratoWebMemorySeatTransport.Key(AiKind, userNo)
                                    If usable.ContainsKey(aiKey) Then
                                        Dim freed As VelratoWebSeatResult = transport.Execute("release", AiKind, userNo)
                                        If freed.Succeeded Then Remember(counts, freed) : usable.Remove(aiKey)
                                    End If
                                Else
                                    VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.UserAccess SET AiEnabled=0,AiSeatUtc=NULL,AiSeatOverflow=0,UpdatedBy=0,UpdatedAt=SYSUTCDATETIME() WHERE UserNo=@u", "@u", userNo)
                                End If
                                VelratoStoreRepository.Exec(c, Nothing, "INSERT sila_web.Audit(Actor,Action,EntityID) VALUES(0,@a,@id)", "@a", If(current = WebKind, "seat_none_web", "seat_none_ai"), "@id", userNo.ToString(CultureInfo.InvariantCulture))
                                enabledUsers.Remove(userNo)
                                report.Disabled += 1
                            End If
                        End If
                    End If
                Next

                ' مقاعد مربوطة لا يقابلها مستخدم مفعّل تُفك بعد انقضاء المهلة.
                For Each orphan In usable.Values.Where(Function(s) s.Kind = current).ToList()
                    ' Seats of enabled users are kept.
                    If enabledUsers.Contains(orphan.UserNo) Then Continue For
                    ' Seats newer than OrphanGrace are kept, while a seat without SinceUtc is
                    ' released now. Example: a seat held for 4 minutes with no enabled user is
                    ' kept, and after 10 minutes it is released.
                    If orphan.SinceUtc.HasValue AndAlso Date.UtcNow - orphan.SinceUtc.Value < OrphanGrace Then Continue For
                    ' A failed release leaves the seat in usable, and the next sync tries again.
                    Dim freed As VelratoWebSeatResult = transport.Execute("release", current, orphan.UserNo)
                    If freed.Succeeded Then
                        Remember(counts, freed)
                        report.Released += 1
                        usable.Remove(VelratoWebMemorySeatTransport.Key(current, orphan.UserNo))
                    End If
                Next

                ' For users not enabled for this kind, any leftover seat time or overflow mark is
                ' cleared.
                VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.UserAccess SET " & seatCol & "=NULL," & overCol & "=0 WHERE " & flag & "=0 AND (" & seatCol & " IS NOT NULL OR " & overCol & "<>0)")
            Next

            ' Counts distinct users with a seat_none row in the last 7 days who are still disabled
            ' for that kind. EntityID is compared as the text form of UserNo.
            report.Overflow = Convert.ToInt32(VelratoStoreRepository.Scalar(c, Nothing, "SELECT COUNT(DISTINCT a.EntityID) FROM sila_web.Audit a JOIN sila_web.UserAccess u ON CONVERT(nvarchar(20),u.UserNo)=a.EntityID WHERE a.Action IN(N'seat_none_web',N'seat_none_ai') AND a.AtUtc>DATEADD(day,-7,SYSUTCDATETIME()) AND (u.WebEnabled=0 OR (a.Action=N'seat_none_ai' AND u.AiEnabled=0))"), CultureInfo.InvariantCulture)
            ' A kind missing from counts is passed as Nothing, so its stored totals are kept
            ' through COALESCE.
            WriteSummary(c, RouteName(transport.Route), If(counts.ContainsKey(WebKind), counts(WebKind), Nothing), If(counts.ContainsKey(AiKind), counts(AiKind), Nothing), report.Overflow)
        End Using
        Return report
    End Function

    ''' <summary>
    ''' Results with no kind or a negative total are ignored. Free is computed from total minus
    ''' assigned when unknown. Example: total 4, assigned 3, free -1 stores free 1. Negative values
    ''' are clamped to 0.
    ''' </summary>
    Private Shared Sub Remember(counts As Dictionary(Of String, VelratoWebSeatKindCount), result As VelratoWebSeatResult)
        If result IsNot Nothing AndAlso Not String.IsNullOrEmpty(result.Kind) AndAlso result.KindTotal >= 0 Then
            counts(result.Kind) = New VelratoWebSeatKindCount() With {.Kind = result.Kind, .Total = result.KindTotal, .Assigned = Math.Max(0, result.KindAssigned), .Free = Math.Max(0, If(result.KindFree >= 0, result.KindFree, result.KindTotal - result.KindAssigned))}
        End If
    End Sub

    Private Shared Sub RecordCounts(connection As String, route As VelratoWebSeatRoute, result As VelratoWebSeatResult)
        ' Returns quietly for unknown totals or kinds, so callers can pass any result.
        If result Is Nothing OrElse result.KindTotal < 0 OrElse String.IsNullOrEmpty(result.Kind) Then Return
        Try
            Using c As New SqlConnection(connection)
                c.Open()
                If Not HasSeatColumns(c) Then Return
                Dim counts As New Dictionary(Of String, VelratoWebSeatKindCount)(StringComparer.Ordinal)
                Remember(counts, result)
                ' Indexing counts by result.Kind is safe because Remember added that key after the
                ' same checks. Only that kind's columns change, and the other kind and the
                ' overflow count are kept through COALESCE.
                WriteSummary(c, RouteName(route), If(result.Kind = WebKind, counts(WebKind), Nothing), If(result.Kind = AiKind, counts(AiKind), Nothing), Nothing)
            End Using
        Catch ex As SqlException
            Trace.WriteLine("Seat summary not saved. Number=" & ex.Number.ToString(CultureInfo.InvariantCulture))
        End Try
    End Sub

    ''' <summary>
    ''' Nothing becomes DBNull, so the parameter is sent as NULL and COALESCE keeps the column's
    ''' current value.
    ''' </summary>
    Private Shared Function Value(number As Integer?) As Object
        Return If(number.HasValue, CType(number.Value, Object), DBNull.Value)
    End Function

    ''' <summary>
    ''' Updates the single settings row with Id 1. The route and check time are always overwritten,
    ''' while counts and overflow change only when supplied.
    ''' </summary>
    Private Shared Sub WriteSummary(c As SqlConnection, route As String, web As VelratoWebSeatKindCount, ai As VelratoWebSeatKindCount, overflow As Integer?)
        VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.Settings SET SeatsRoute=@r,SeatsWebTotal=COALESCE(@wt,SeatsWebTotal),SeatsWebFree=COALESCE(@wf,SeatsWebFree),SeatsAiTotal=COALESCE(@at,SeatsAiTotal),SeatsAiFree=COALESCE(@af,SeatsAiFree),SeatsOverflow=COALESCE(@o,SeatsOverflow),SeatsCheckedUtc=SYSUTCDATETIME() WHERE Id=1", "@r", route, "@wt", Value(If(web Is Nothing, CType(Nothing, Integer?), web.Total)), "@wf", Value(If(web Is Nothing, CType(Nothing, Integer?), web.Free)), "@at", Value(If(ai Is Nothing, CType(Nothing, Integer?), ai.Total)), "@af", Value(If(ai Is Nothing, CType(Nothing, Integer?), ai.Free)), "@o", Value(overflow))
    End Sub

    Private Shared Sub WriteRoute(c As SqlConnection, route As String)
        VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.Settings SET SeatsRoute=@r,SeatsCheckedUtc=SYSUTCDATETIME() WHERE Id=1", "@r", route)
    End Sub

    ''' <summary>
    ''' Both updates are conditional, so repeating a call changes nothing. Allowing clears only this
    ''' class's pause code.
    ''' </summary>
    Public Shared Sub MarkWebRoute(c As SqlConnection, allowed As Boolean)
        If allowed Then
            VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.Settings SET PausedCode=NULL WHERE Id=1 AND PausedCode=@p", "@p", LegacyPausedCode)
        Else
            VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.Settings SET PausedCode=@p WHERE Id=1 AND ISNULL(PausedCode,N'')<>@p", "@p", LegacyPausedCode)
            ' The route is written only when HasSeatColumns reports the seat schema.
            If HasSeatColumns(c) Then WriteRoute(c, "legacy")
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the AiEnabled column does not exist. Otherwise both the web and AI flags
    ''' must be set for exactly this user.
    ''' </summary>
    Public Shared Function UserHoldsAi(connection As String, userNo As Long) As Boolean
        Using c As New SqlConnection(connection)
            c.Open()
            If IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT COL_LENGTH(N'sila_web.UserAccess',N'AiEnabled')")) Then Return True
            Dim value As Object = VelratoStoreRepository.Scalar(c, Nothing, "SELECT COUNT(*) FROM sila_web.UserAccess WHERE UserNo=@u AND WebEnabled=1 AND AiEnabled=1", "@u", userNo)
            Return value IsNot Nothing AndAlso Convert.ToInt32(value, CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Filled by Sync. Ran is True only after a successful status call, and Message is set on the
    ''' early returns.
    ''' </summary>
    Public NotInheritable Class SyncReport
        Public Property Route As VelratoWebSeatRoute
        Public Property Ran As Boolean
        Public Property Acquired As Integer
        Public Property Disabled As Integer
        Public Property Released As Integer
        ''' <summary>مستخدمون أُوقفوا خلال الأيام السبعة الأخيرة لعدم توفر مقعد.</summary>
        Public Property Overflow As Integer
        ''' <summary>
        ''' Defaults to empty so callers can display it without a null check.
        ''' </summary>
        Public Property Message As String = ""
    End Class
End Class
