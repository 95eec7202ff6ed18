' Publishes prepared share-link snapshots from the company's SQL database to a remote HTTP relay,
' deletes revoked ones there, and pulls back view records and requests for individual
' statement-line PDFs. Sync is the entry point: it calls SyncCore, which resolves the device
' context with Capture and keeps ShareRelayBase in step with it. SyncCore then fetches a batch
' through a stored procedure, runs PushRow on each row, and finishes with PullViews and
' PullLineRequests. Every relay call goes through Send or SendBroker, which attach a bearer token
' from SessionToken; that token is cached in shared fields together with the context, the failure
' count and the retry schedules. This state is process-wide, so it is shared across connection
' strings and across the helper entry points that other code calls with the device session.
Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports ZaldaTor.Core

''' <summary>
''' Mirrors the already prepared minimized shares to the cloud relay so that
''' customers can open the links from anywhere; without it the links open
''' inside the company network only.
''' </summary>
Public NotInheritable Class SilaWebShareRelay

    Public Const DefaultDays As Integer = 10
    ''' <summary>
    ''' ReadSettings clamps the stored ShareLinkDays into 1..MaxDays, so a stored 45 is shown as 30
    ''' and a stored 0 is shown as 1.
    ''' </summary>
    Public Const MaxDays As Integer = 30
    Public Const BatchSize As Integer = 20
    Public Const MaxFailures As Integer = 10
    ''' <summary>
    ''' 4,194,304 bytes. It is checked against the PdfBytes column before the main PDF blob is
    ''' loaded, and against the loaded bytes for statement-line PDFs.
    ''' </summary>
    Public Const MaxPdfBytes As Integer = 4 * 1024 * 1024
    ''' <summary>
    ''' 524,288 bytes. A larger branding logo is silently not uploaded, and PushRow still proceeds
    ''' without it.
    ''' </summary>
    Public Const MaxLogoBytes As Integer = 512 * 1024
    ''' <summary>
    ''' BuildPayload drops statement lines from the end until the UTF-8 size of the serialized
    ''' envelope is at or below this many bytes.
    ''' </summary>
    Public Const MaxJsonBytes As Integer = 256000
    ''' <summary>
    ''' When set, NewClient uses this handler instead of its own, and the HttpClient does not
    ''' dispose it.
    ''' </summary>
    Public Shared Property TestHandler As HttpMessageHandler

    ''' <summary>
    ''' A cached session token is reused for 170 minutes from issue before SessionToken asks for a
    ''' new one. A 401 discards it earlier.
    ''' </summary>
    Private Const SessionMinutes As Integer = 170
    Private Const HttpTimeoutSeconds As Integer = 60
    ''' <summary>
    ''' SyncCore stops starting new rows once this many seconds have passed since the cycle began.
    ''' The same deadline also limits PullLineRequests.
    ''' </summary>
    Private Const CycleBudgetSeconds As Integer = 45
    Private Const ViewsEverySeconds As Integer = 60
    ''' <summary>
    ''' After a bare 404 (no error code), the relay is treated as absent for this many hours, both
    ''' for publishing (Unsupported) and for view polling (PullViews).
    ''' </summary>
    Private Const UnsupportedHours As Integer = 6
    ''' <summary>
    ''' Send retries a 429 up to three times, and Raw sleeps before each return. A fourth 429 is
    ''' handed back to the caller.
    ''' </summary>
    Private Const Max429Retries As Integer = 3
    Private Const MaxLineRequestsPerCycle As Integer = 10
    ''' <summary>
    ''' Line requests whose RowNo falls outside 1..100000 are ignored before any database work is
    ''' done.
    ''' </summary>
    Private Const MaxLineRow As Integer = 100000
    ''' <summary>
    ''' Caps every SendWithDeviceSession call at 45 seconds, even when the caller's own token would
    ''' allow longer.
    ''' </summary>
    Private Const BrokerDeadlineSeconds As Integer = 45

    ''' <summary>
    ''' A 0/1 flag swapped with Interlocked.Exchange. An overlapping Sync returns at once instead of
    ''' waiting, so at most one cycle runs at a time.
    ''' </summary>
    Private Shared _busy As Integer
    ''' <summary>
    ''' Counts consecutive stopped or failed cycles and drives BackoffMinutes. A clean cycle or Save
    ''' resets it to zero.
    ''' </summary>
    Private Shared _failures As Integer
    ''' <summary>
    ''' The cached bearer token. _sessionKey holds the activation code, fingerprint and service URL
    ''' it was issued for, and a change in any of these forces a new session.
    ''' </summary>
    Private Shared _session As String
    Private Shared _sessionKey As String
    ''' <summary>
    ''' Cached result of Capture, with _contextCloud, _contextReason and _contextUntilUtc. A Nothing
    ''' context is cached too, together with its reason.
    ''' </summary>
    Private Shared _context As VelratoWebShareRelayContext
    Private Shared _contextCloud As Boolean
    ''' <summary>
    ''' The last text written to ShareRelayState. WriteState compares failure texts against it to
    ''' skip repeated identical updates.
    ''' </summary>
    Private Shared _writtenState As String
    ''' <summary>
    ''' In-memory status exposed through LastState. It is persisted only when SyncCore or
    ''' Unsupported passes it to WriteState.
    ''' </summary>
    Private Shared _lastState As String = "لم تبدأ روابط السحابة بعد."
    ''' <summary>
    ''' Cycles starting before this time return right after the context and base checks. Backoff
    ''' sets it and a clean cycle clears it.
    ''' </summary>
    Private Shared _nextAttemptUtc As Date = Date.MinValue
    Private Shared _nextViewsUtc As Date = Date.MinValue
    Private Shared _unsupportedUntilUtc As Date = Date.MinValue
    ''' <summary>
    ''' The activation-code|fingerprint pair the server refused while issuing a session. SyncCore
    ''' skips whole cycles for that same pair until _rejectedUntilUtc.
    ''' </summary>
    Private Shared _rejectedKey As String = ""
    Private Shared _rejectedUntilUtc As Date = Date.MinValue
    ''' <summary>
    ''' Set just before each session request, so that Failure can copy into _rejectedKey the pair
    ''' that was refused.
    ''' </summary>
    Private Shared _sessionRejectKey As String = ""
    Private Shared _sessionUntilUtc As Date = Date.MinValue
    Private Shared _contextReason As String = ""
    Private Shared _contextUntilUtc As Date = Date.MinValue
    ''' <summary>
    ''' Logo hashes already uploaded during this process, read and updated under a lock on the set
    ''' itself. A failed upload is not recorded, so it is tried again on a later push.
    ''' </summary>
    Private Shared ReadOnly LogosSent As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Test hooks. TestLocal bypasses Capture's checks, TestCloud forces the cloud-company result,
    ''' TestClock replaces the system clock, and TestRetryDelay overrides the 429 pause length.
    ''' </summary>
    Friend Shared TestLocal As VelratoWebShareRelayContext
    Friend Shared TestCloud As Boolean?
    Friend Shared TestClock As Func(Of Date)
    Friend Shared TestRetryDelay As TimeSpan?
    ''' <summary>
    ''' Private constructor, because every member is shared and the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared ReadOnly Property LastState As String
        Get
            Return _lastState
        End Get
    End Property

    ''' <summary>
    ''' All scheduling and expiry comparisons go through here, so TestClock can drive backoff,
    ''' session lifetime and cache windows.
    ''' </summary>
    Private Shared Function NowUtc() As Date
        If TestClock IsNot Nothing Then
            Return TestClock()
        End If
        Return Date.UtcNow
    End Function

    ''' <summary>
    ''' Puts the schedules, session, context cache, status texts and uploaded-logo set back to their
    ''' initial values so tests start from a known state.
    ''' </summary>
    Friend Shared Sub ResetForTest()
        _failures = 0
        _nextAttemptUtc = Date.MinValue
        _nextViewsUtc = Date.MinValue
        _unsupportedUntilUtc = Date.MinValue
        _session = Nothing
        _sessionKey = Nothing
        _sessionUntilUtc = Date.MinValue
        _rejectedKey = ""
        _rejectedUntilUtc = Date.MinValue
        _sessionRejectKey = ""
        _context = Nothing
        _contextReason = ""
        _contextCloud = False
        _contextUntilUtc = Date.MinValue
        _writtenState = Nothing
        _lastState = "لم تبدأ روابط السحابة بعد."
        SyncLock LogosSent
            LogosSent.Clear()
        End SyncLock
    End Sub

    Friend Shared ReadOnly Property NextAttemptUtc As Date
        Get
            Return _nextAttemptUtc
        End Get
    End Property

    ''' <summary>
    ''' Decides whether this device may use the relay. It returns a context only for a non-cloud,
    ''' activated device that has a fingerprint and a service URL; otherwise it returns Nothing,
    ''' with the reason in the ByRef argument and cloud=True for cloud companies. Outside the test
    ''' hooks, results are cached: a context is kept for 10 minutes and a Nothing result for 1
    ''' minute, so a blocked device is rechecked sooner. The test hooks return before the cache is
    ''' read or written.
    ''' </summary>
    Private Shared Function Capture(ByRef reason As String, ByRef cloud As Boolean) As VelratoWebShareRelayContext
        reason = ""
        cloud = False
        If TestCloud.HasValue AndAlso TestCloud.Value Then
            cloud = True
            reason = "هذه شركة سحابية: روابطها تفتح من أي مكان أصلًا."
            Return Nothing
        End If
        If TestLocal IsNot Nothing Then
            Return TestLocal
        End If
        Dim currentUtc = NowUtc()
        If currentUtc < _contextUntilUtc Then
            reason = _contextReason
            cloud = _contextCloud
            Return _context
        End If
        Dim captured As VelratoWebShareRelayContext = Nothing
        Try
            ' The order matters. An online runtime counts as a cloud company before version
            ' support is checked, and an activation code starting with "CLOUD-" is also treated as
            ' a cloud company.
            If SilaCloudRuntime.IsOnline Then
                cloud = True
                reason = "هذه شركة سحابية: روابطها تفتح من أي مكان أصلًا."
            ElseIf Not SilaCloudRuntime.SupportsOnline Then
                reason = "روابط السحابة غير متاحة لهذا الإصدار"
            Else
                Dim code = If(GlobalVariables.ActivationKeyCode, "").Trim()
                If code.StartsWith("CLOUD-", StringComparison.OrdinalIgnoreCase) Then
                    cloud = True
                    reason = "هذه شركة سحابية: روابطها تفتح من أي مكان أصلًا."
                ElseIf code = "" Then
                    reason = "هذا الجهاز غير مفعّل بكود سيلا"
                Else
                    Dim fingerprint = If(SilaActivationRuntime.GetCurrentDeviceFingerprint(), "").Trim()
                    Dim serviceUrl = SilaCloudRuntime.ServiceUrl
                    If fingerprint = "" Then
                        reason = "تعذر قراءة بصمة هذا الجهاز"
                    ElseIf String.IsNullOrWhiteSpace(serviceUrl) Then
                        reason = "عنوان خادم سيلا غير مضبوط على هذا الجهاز"
                    Else
                        ' Prefers the accepted, signed form of the fingerprint. On IO, access or
                        ' cryptographic failure, or an empty result, it falls back to the raw
                        ' fingerprint, and the raw value is always sent as LegacyFingerprint.
                        Dim signed = fingerprint
                        Try
                            signed = If(SilaDeviceIdentity.AcceptedOr(fingerprint), fingerprint).Trim()
                        Catch ex As Exception When TypeOf ex Is System.IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is Security.Cryptography.CryptographicException
                            signed = fingerprint
                        End Try
                        captured = New VelratoWebShareRelayContext With {
                            .ActivationCode = code,
                            .Fingerprint = If(signed = "", fingerprint, signed),
                            .LegacyFingerprint = fingerprint,
                            .DeviceName = Environment.MachineName,
                            .ServiceUrl = serviceUrl
                        }
                    End If
                End If
            End If
        Catch ex As Exception When TypeOf ex Is InvalidOperationException _
                                OrElse TypeOf ex Is UnauthorizedAccessException _
                                OrElse TypeOf ex Is System.IO.IOException _
                                OrElse TypeOf ex Is ArgumentException _
                                OrElse TypeOf ex Is JsonException
            ' The listed exceptions leave no context and a reason naming the exception type. That
            ' result is cached below for one minute like any other blocked state.
            reason = "تعذر قراءة تفعيل هذا الجهاز (" & ex.GetType().Name & ")"
        End Try
        _context = captured
        _contextReason = reason
        _contextCloud = cloud
        ' A context captured at time T is reused until T+10 minutes; a Nothing result captured at
        ' T is rechecked after T+1 minute.
        _contextUntilUtc = currentUtc.AddMinutes(If(captured Is Nothing, 1, 10))
        Return captured
    End Function

    ''' <summary>
    ''' Before document classification is enabled, every live link is
    ''' attested to the company's share origin and the origin is armed on
    ''' the cloud.
    ''' </summary>
    Public Shared Function PrepareClassificationActivation(cs As String) As String
        ' Returns "" on success, or a user-facing message. The success path runs in a fixed order:
        ' read the origin identity, make one initial attestation with generation 0, attest each
        ' live link with its own privacy generation, arm the origin on the server, and only then
        ' stamp CloudArmedUtc. The first failing step returns and leaves CloudArmedUtc untouched.
        Dim reason As String = ""
        Dim cloud As Boolean = False
        Dim context = Capture(reason, cloud)
        ' Cloud companies are refused here outright rather than attested, and they get their own
        ' message.
        If cloud Then Return "يلزم التحقق من سجل الروابط السحابية السابقة لهذه الشركة قبل تفعيل السرية، حتى بعد نقلها إلى الاستضافة."
        If context Is Nothing Then Return "تعذر التحقق من روابط الشركة السحابية قبل تفعيل السرية."
        Try
            Using c As New SqlConnection(cs)
                c.Open()
                Dim identity As JObject = ReadShareOrigin(c)
                If identity Is Nothing Then Return "يلزم تجهيز هوية رابط الشركة الآمن قبل تفعيل السرية."
                Using http As HttpClient = NewClient(context.ServiceUrl)
                    Dim proof = AttestOrigin(c, http, context, identity, New String("0"c, 64), 0)
                    If Not proof.Success Then Return "تعذر توثيق رابط الشركة: " & If(proof.Code, "SHARE_ORIGIN_UNAVAILABLE")
                    ' Live links are those neither revoked nor expired. TokenHash is converted to
                    ' lowercase hex (style 2) so it matches the 64-character route segment that
                    ' AttestOrigin builds.
                    Dim live = Tables(c,
                        "SELECT LOWER(CONVERT(varchar(64),TokenHash,2)) TokenHash,ISNULL(PrivacyGeneration,0) Generation FROM sila_web.ShareLink WHERE RevokedUtc IS NULL AND ExpiresUtc>SYSUTCDATETIME()").Tables(0)
                    For Each row As DataRow In live.Rows
                        Dim attest = AttestOrigin(c, http, context, identity, CStr(row("TokenHash")), Convert.ToInt64(row("Generation"), Globalization.CultureInfo.InvariantCulture))
                        If Not attest.Success Then
                            Return "تعذر توثيق أحد روابط الشركة: " & If(attest.Code, "SHARE_ORIGIN_UNAVAILABLE")
                        End If
                    Next
                    Dim armed = Send(http, context, HttpMethod.Post, "v1/web/share-origins/" & CStr(identity("OriginId")) & "/arm", Function() JsonContent("{}"), Nothing)
                    If Not armed.Success Then Return "تعذر تجهيز حماية الروابط: " & If(armed.Code, "SHARE_ORIGIN_UNAVAILABLE")
                    ' Both flags must parse as true, and BoolOf yields false when either is
                    ' missing. Otherwise the message reports the server's UnmappedLive count,
                    ' which is 0 when that key is absent.
                    If Not BoolOf(armed.Body, "Ready") OrElse Not BoolOf(armed.Body, "Armed") Then
                        Return "توجد روابط سحابية قديمة لم تُربط بشركاتها بعد (" & LongOf(armed.Body, "UnmappedLive").ToString(Globalization.CultureInfo.InvariantCulture) & ")؛ يلزم توثيقها قبل تفعيل السرية."
                    End If
                    ' Written only after the server has confirmed Ready and Armed, so the stamp
                    ' always reflects a confirmed arm.
                    Exec(c, "UPDATE dbo.TblDocumentClassificationShareOrigin SET CloudArmedUtc=SYSUTCDATETIME() WHERE Id=1")
                End Using
                Return ""
            End Using
        Catch ex As Exception When TypeOf ex Is SqlException _
                                       OrElse TypeOf ex Is HttpRequestException _
                                       OrElse TypeOf ex Is System.IO.IOException _
                                       OrElse TypeOf ex Is InvalidOperationException _
                                       OrElse TypeOf ex Is ArgumentException
            ' Only the listed exception types become this generic message. Any other exception
            ' propagates to the caller.
            Return "تعذر التحقق من حماية الروابط السحابية؛ لم تُفعّل السرية."
        End Try
    End Function

    ''' <summary>
    ''' Builds the identity JSON with OriginId as a lowercase GUID, Slug, DatabaseName and Secret as
    ''' base64. It returns Nothing in any of these cases: the origin table is absent, the
    ''' secure-link status is invalid, the status names another database or has an empty slug, or
    ''' the table does not have exactly one Id=1 row.
    ''' </summary>
    Private Shared Function ReadShareOrigin(c As SqlConnection) As JObject
        If CInt(Scalar(c, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblDocumentClassificationShareOrigin',N'U') IS NULL THEN 0 ELSE 1 END")) = 0 Then Return Nothing
        Dim secure = SilaWebSecureLink.Status()
        ' The database of this connection string is compared case-insensitively with the one the
        ' secure-link status was prepared for.
        Dim database = New SqlConnectionStringBuilder(c.ConnectionString).InitialCatalog
        If secure Is Nothing OrElse Not secure.Valid _
                OrElse Not String.Equals(secure.Database, database, StringComparison.OrdinalIgnoreCase) _
                OrElse String.IsNullOrWhiteSpace(secure.Slug) Then Return Nothing
        Dim rows = Tables(c, "SELECT OriginID,Secret FROM dbo.TblDocumentClassificationShareOrigin WHERE Id=1").Tables(0)
        If rows.Rows.Count <> 1 Then Return Nothing
        Return New JObject From {
            {"OriginId", CType(rows.Rows(0)("OriginID"), Guid).ToString("D").ToLowerInvariant()},
            {"Slug", secure.Slug},
            {"DatabaseName", database},
            {"Secret", Convert.ToBase64String(DirectCast(rows.Rows(0)("Secret"), Byte()))}
        }
    End Function

    Private Shared Function AttestOrigin(c As SqlConnection, http As HttpClient, context As VelratoWebShareRelayContext,
                                         identity As JObject, hash As String, generation As Long) As RelayAnswer
        ' Works on a deep clone, so adding Generation never alters the identity object that
        ' PrepareClassificationActivation reuses for every link in its loop.
        Dim payload = DirectCast(identity.DeepClone(), JObject)
        payload("Generation") = generation
        Return Send(http, context, HttpMethod.Post, "v1/web/shares/" & hash & "/origin", Function() JsonContent(payload.ToString(Formatting.None)), Nothing)
    End Function

    ''' <summary>
    ''' Builds the settings view without contacting the relay. When the schema is missing it reports
    ''' Installed=False; otherwise it reads the switch and days, counts live links per relay state,
    ''' and composes StateText from Capture's result and the stored state.
    ''' </summary>
    Public Shared Function ReadSettings(cs As String) As VelratoWebShareRelaySettings
        Dim s As New VelratoWebShareRelaySettings
        Using c As New SqlConnection(cs)
            c.Open()
            If Not IsInstalled(c) Then
                s.Installed = False
                s.Enabled = False
                s.StateText = "تظهر روابط السحابة بعد أن يحدّث سيلا ويب هذه الشركة (تلقائيًا على الجهاز الرئيسي بعد تحديث سيلا)."
                Return s
            End If
            s.Installed = True
            Dim settings = Table(c, "SELECT ShareRelayEnabled,ShareLinkDays,ShareRelayBase,ShareRelayState FROM sila_web.Settings WHERE Id=1")
            If settings.Rows.Count = 1 Then
                s.Enabled = CBool(settings.Rows(0)("ShareRelayEnabled"))
                s.Days = Math.Max(1, Math.Min(MaxDays, CInt(settings.Rows(0)("ShareLinkDays"))))
            End If
            ' Only live links are counted. Both 'pending' and 'json' add to Pending, while
            ' 'published' and 'failed' have their own totals.
            For Each row As DataRow In Table(c, "SELECT RelayState,COUNT(*) n FROM sila_web.ShareLink WHERE RelayState IN('pending','json','published','failed') AND RevokedUtc IS NULL AND ExpiresUtc>SYSUTCDATETIME() GROUP BY RelayState").Rows
                Dim count = Convert.ToInt32(row("n"), Globalization.CultureInfo.InvariantCulture)
                Select Case Convert.ToString(row("RelayState"), Globalization.CultureInfo.InvariantCulture)
                    Case "published"
                        s.Published += count
                    Case "failed"
                        s.Failed += count
                    Case Else
                        s.Pending += count
                End Select
            Next
            Dim blocked = ""
            Dim cloud = False
            Dim context = Capture(blocked, cloud)
            s.Applicable = (context IsNot Nothing)
            ' ShareRelayBase is non-empty only after Save or SyncCore has found the relay usable,
            ' so an empty base means publishing has not started yet.
            Dim base = settings.Rows.Count = 1 AndAlso Not IsDBNull(settings.Rows(0)("ShareRelayBase")) AndAlso Convert.ToString(settings.Rows(0)("ShareRelayBase"), Globalization.CultureInfo.InvariantCulture) <> ""
            Dim stateText = If(settings.Rows.Count = 1 AndAlso Not IsDBNull(settings.Rows(0)("ShareRelayState")), Convert.ToString(settings.Rows(0)("ShareRelayState"), Globalization.CultureInfo.InvariantCulture), "")
            ' Precedence is cloud company, then no context, then switched off, then no base yet
            ' (stored state or a waiting message), then the counts. The stored state is appended
            ' unless it starts with the same prefix that SyncCore's success texts begin with.
            If cloud Then
                s.StateText = blocked & " لا يلزم هذا الخيار."
            ElseIf context Is Nothing Then
                s.StateText = blocked & "؛ الروابط الآن تفتح داخل شبكة الشركة فقط."
            ElseIf Not s.Enabled Then
                s.StateText = "مطفأ: الروابط الجديدة تفتح داخل شبكة الشركة فقط، ولا تُحفظ أي نسخة على سحابة سيلا."
            ElseIf Not base Then
                s.StateText = If(stateText <> "", stateText, "مفعّل؛ يبدأ النشر على سحابة سيلا في الدورة التالية لسيلا ويب على الجهاز الرئيسي.")
            Else
                s.StateText = "مفعّل: يفتح العميل الرابط من أي مكان. منشور " & s.Published.ToString(Globalization.CultureInfo.InvariantCulture) & "، بانتظار النشر " & s.Pending.ToString(Globalization.CultureInfo.InvariantCulture) & If(s.Failed > 0, "، تعذر نشره " & s.Failed.ToString(Globalization.CultureInfo.InvariantCulture) & " (يفتح داخل شبكة الشركة فقط)", "") & "." & If(stateText <> "" AndAlso Not stateText.StartsWith("يعمل", StringComparison.Ordinal), " " & stateText, "")
            End If
        End Using
        Return s
    End Function

    ''' <summary>
    ''' Throws InvalidOperationException when the schema is missing. Otherwise it flips the switch
    ''' through the stored procedure on behalf of actor, which defaults to 0.
    ''' </summary>
    Public Shared Sub Save(cs As String, enabled As Boolean, Optional actor As Long = 0)
        Using c As New SqlConnection(cs)
            c.Open()
            If Not IsInstalled(c) Then Throw New InvalidOperationException("تظهر روابط السحابة بعد أن يحدّث سيلا ويب هذه الشركة (تلقائيًا على الجهاز الرئيسي بعد تحديث سيلا).")
            Exec(c, "EXEC sila_web.v1_share_relay_switch @Enabled=@e,@Actor=@a", "@e", enabled, "@a", actor)
            If enabled Then
                Dim blocked = ""
                Dim cloudBlocked = False
                Dim context = Capture(blocked, cloudBlocked)
                ' When enabling, the base is set straight away only if a context exists and the
                ' unsupported window has passed. The ShareRelayEnabled=1 condition keeps a
                ' concurrent disable from being overwritten. Disabling does not clear the base
                ' here; SyncCore does that on its next run.
                If context IsNot Nothing AndAlso NowUtc() >= _unsupportedUntilUtc Then
                    Exec(c, "UPDATE sila_web.Settings SET ShareRelayBase=@b WHERE Id=1 AND ShareRelayEnabled=1", "@b", "https://links.cloudrelay.example")
                End If
            End If
        End Using
        ' Clearing the backoff and the written state makes the next Sync run immediately and
        ' rewrite ShareRelayState even if the text is unchanged.
        _failures = 0
        _nextAttemptUtc = Date.MinValue
        _writtenState = Nothing
    End Sub

    Public Shared Sub Sync(cs As String)
        ' A blank connection string, or a cycle already in progress, returns without doing
        ' anything.
        If String.IsNullOrWhiteSpace(cs) OrElse Threading.Interlocked.Exchange(_busy, 1) = 1 Then Return
        Try
            SyncCore(cs)
        Catch ex As Exception When TypeOf ex Is SqlException _
                                  OrElse TypeOf ex Is InvalidOperationException _
                                  OrElse TypeOf ex Is HttpRequestException _
                                  OrElse TypeOf ex Is OperationCanceledException _
                                  OrElse TypeOf ex Is Net.WebException _
                                  OrElse TypeOf ex Is System.IO.IOException _
                                  OrElse TypeOf ex Is JsonException _
                                  OrElse TypeOf ex Is UriFormatException _
                                  OrElse TypeOf ex Is FormatException
            ' Backoff runs first so the message shows the new delay. The first failure waits 1
            ' minute and the third waits 4 minutes. Exceptions not listed propagate, but Finally
            ' still releases _busy.
            Backoff()
            _lastState = "تعذر إكمال دورة روابط السحابة (" & ex.GetType().Name & ")؛ يعيد سيلا المحاولة تلقائيًا بعد " & BackoffMinutes().ToString(Globalization.CultureInfo.InvariantCulture) & " دقيقة."
        Finally
            Threading.Interlocked.Exchange(_busy, 0)
        End Try
    End Sub

    ''' <summary>
    ''' One relay cycle. It syncs ShareRelayBase with the context, applies the backoff and rejection
    ''' gates, pushes the batch, then pulls views and line requests, and finally records success or
    ''' backs off. Any StopCycle outcome or failed pull counts as a failed cycle.
    ''' </summary>
    Private Shared Sub SyncCore(cs As String)
        Using c As New SqlConnection(cs)
            c.Open()
            If Not IsInstalled(c) Then
                _lastState = "روابط السحابة تنتظر تحديث سيلا ويب لهذه الشركة."
                Return
            End If
            Dim settings = Table(c, "SELECT ShareRelayEnabled,ShareRelayBase,ShareRelayViewCursor FROM sila_web.Settings WHERE Id=1")
            If settings.Rows.Count <> 1 Then Return
            Dim enabled = CBool(settings.Rows(0)("ShareRelayEnabled"))
            Dim currentBase As String = If(IsDBNull(settings.Rows(0)("ShareRelayBase")), Nothing, Convert.ToString(settings.Rows(0)("ShareRelayBase"), Globalization.CultureInfo.InvariantCulture))
            Dim blocked = ""
            Dim cloud = False
            Dim context = Capture(blocked, cloud)
            Dim currentUtc = NowUtc()
            ' The base is wanted only with a context, the switch on, and no active unsupported
            ' window; in every other case it is cleared to NULL. It is written only when the
            ' stored value differs ordinally.
            Dim desiredBase As String = If(context IsNot Nothing AndAlso enabled AndAlso currentUtc >= _unsupportedUntilUtc, "https://links.cloudrelay.example", Nothing)
            If currentBase Is Nothing Then currentBase = ""
            If Not String.Equals(currentBase, If(desiredBase, ""), StringComparison.Ordinal) Then
                Exec(c, "UPDATE sila_web.Settings SET ShareRelayBase=@b WHERE Id=1", "@b", If(desiredBase IsNot Nothing, CType(desiredBase, Object), DBNull.Value))
            End If
            ' This runs before the backoff gate, so a blocked device updates its status every
            ' cycle. WriteState's deduplication keeps the database writes to actual changes.
            If context Is Nothing Then
                _lastState = blocked
                WriteState(c, If(cloud, blocked, blocked & "؛ الروابط تفتح داخل شبكة الشركة فقط."), False)
                Return
            End If
            If currentUtc < _nextAttemptUtc Then
                Return
            End If
            ' A pair that was refused while issuing a session waits out the six-hour window. A
            ' different activation code or fingerprint resumes at once.
            If currentUtc < _rejectedUntilUtc AndAlso String.Equals(_rejectedKey, context.ActivationCode & "|" & context.Fingerprint, StringComparison.Ordinal) Then
                Return
            End If
            ' The procedure returns link rows in table 0 and their lines in table 1. Tables pads
            ' the set to two tables, so the ShareLinkID lookup below works even with one result
            ' set.
            Dim batch = Tables(c, "EXEC sila_web.v1_share_relay_batch @Max=@m", "@m", BatchSize)
            Dim rows = batch.Tables(0).Rows.Cast(Of DataRow)().ToList()
            ' Views are due when the interval has passed and some unexpired link is in 'json',
            ' 'published' or 'failed'. This count does not filter on RevokedUtc.
            Dim views = currentUtc >= _nextViewsUtc AndAlso CInt(Scalar(c, "SELECT COUNT(*) FROM sila_web.ShareLink WHERE RelayState IN('json','published','failed') AND ExpiresUtc>SYSUTCDATETIME()")) > 0
            If rows.Count = 0 AndAlso Not views Then
                ' The idle text replaces _lastState only when no failures are pending, so an error
                ' message stays visible until a clean cycle.
                If _failures = 0 Then _lastState = If(enabled, "يعمل: لا روابط تنتظر النشر.", "مطفأ: لا روابط على السحابة.")
                Return
            End If
            ' A link with no line rows gets an empty sequence from the lookup rather than an
            ' error.
            Dim lines = batch.Tables(1).Rows.Cast(Of DataRow)().ToLookup(Function(r) CLng(r("ShareLinkID")))
            Dim budget = currentUtc.AddSeconds(CycleBudgetSeconds)
            Dim activeFamily = 0
            Dim ceilingHit = False
            Using http As HttpClient = NewClient(context.ServiceUrl)
                ' Done counts toward activeFamily and Skip is ignored. StopCycle abandons the
                ' remaining rows and also skips the views and line-request pulls.
                For Each row In rows
                    If NowUtc() > budget Then Exit For
                    Select Case PushRow(c, http, context, row, lines(CLng(row("ShareLinkID"))).ToList())
                        Case Outcome.Done
                            activeFamily += 1
                        Case Outcome.StopCycle
                            ceilingHit = True
                            Exit For
                    End Select
                Next
                ' Views are pulled before line requests. A failed views pull marks the cycle
                ' failed and skips the line requests.
                If Not ceilingHit AndAlso views AndAlso Not PullViews(c, http, context) Then
                    ceilingHit = True
                End If
                If Not ceilingHit AndAlso views AndAlso Not PullLineRequests(c, http, context, budget) Then
                    ceilingHit = True
                End If
            End Using
            ' On a failed cycle, _lastState already holds the text set by Failure, Unsupported or
            ' a pull, and that text is persisted without a success timestamp.
            If ceilingHit Then
                Backoff()
                WriteState(c, _lastState, False)
            Else
                _failures = 0
                _nextAttemptUtc = Date.MinValue
                ' activeFamily counts every Done outcome, so rows marked 'failed', 'retry' or
                ' 'gone' are included. With two published and one invalid hash, the count is 3.
                _lastState = "يعمل: نُشر أو حُدّث " & activeFamily.ToString(Globalization.CultureInfo.InvariantCulture) & " رابطًا في هذه الدورة."
                WriteState(c, "يعمل: آخر نشر على سحابة سيلا ناجح.", True)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Handles one link according to its RelayState. 'revoke' sends a DELETE, 'pending' and 'json'
    ''' are (re)published, and any other state is skipped. Publishing attests the origin when
    ''' needed, PUTs the JSON snapshot, uploads the logo if the relay lacks it, and uploads the PDF
    ''' unless the relay reports HasPdf, marking each outcome through Mark.
    ''' </summary>
    Private Shared Function PushRow(c As SqlConnection, http As HttpClient, context As VelratoWebShareRelayContext, row As DataRow, lines As List(Of DataRow)) As Outcome
        Dim id = CLng(row("ShareLinkID"))
        Dim hash = Convert.ToString(row("TokenHash"), Globalization.CultureInfo.InvariantCulture).Trim().ToLowerInvariant()
        Dim state = Convert.ToString(row("RelayState"), Globalization.CultureInfo.InvariantCulture)
        ' A hash that is not 64 lowercase hex digits after trimming and lowercasing is marked
        ' failed locally and is never sent.
        If Not Regex.IsMatch(hash, "^[0-9a-f]{64}$") Then
            Mark(c, id, state, "failed", "SHARE_INVALID", False)
            Return Outcome.Done
        End If
        Dim route = "v1/web/shares/" & hash
        If state = "revoke" Then
            Dim gone = Send(http, context, HttpMethod.Delete, route, Nothing, Nothing)
            ' A failure raised while getting the session can carry its own 404. FromSession keeps
            ' that from being read as "link already gone".
            If Not gone.FromSession AndAlso (gone.Status = 404 OrElse gone.Success) Then
                Mark(c, id, state, "gone", Nothing, False)
                Return Outcome.Done
            End If
            Return Failure(c, id, state, gone)
        ElseIf state <> "pending" AndAlso state <> "json" Then
            Return Outcome.Skip
        End If
        ' The origin is required when the classification column exists and some setting with group
        ' 0 (or NULL) has classification enabled.
        Dim requireOrigin = CInt(Scalar(c, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NULL THEN 0 ELSE 1 END")) = 1 _
            AndAlso CInt(Scalar(c, "SELECT COUNT(*) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND DocumentClassificationEnabled=1")) > 0
        Dim origin As JObject = ReadShareOrigin(c)
        If origin IsNot Nothing Then
            Dim generation = CLng(Scalar(c, "SELECT ISNULL(PrivacyGeneration,0) FROM sila_web.ShareLink WHERE ShareLinkID=@i", "@i", id))
            Dim originProof = AttestOrigin(c, http, context, origin, hash, generation)
            ' When the origin is not required, a failed attestation is ignored and the push
            ' continues.
            If Not originProof.Success AndAlso requireOrigin Then Return Failure(c, id, state, originProof)
        ElseIf requireOrigin Then
            Mark(c, id, state, "failed", "SHARE_ORIGIN_REQUIRED", False)
            Return Outcome.Done
        End If

        Dim logoHash = If(IsDBNull(row("LogoHash")), "", Convert.ToString(row("LogoHash"), Globalization.CultureInfo.InvariantCulture).Trim().ToLowerInvariant())
        Dim payloadJson = BuildPayload(row, lines, logoHash)
        Dim answer = Send(http, context, HttpMethod.Put, route, Function() JsonContent(payloadJson), Nothing)
        ' A 404 without an error code is taken as the relay route not existing at all. A 404 with
        ' a code goes through Failure like any other rejection.
        If answer.Status = 404 AndAlso answer.Code = "" Then Return Unsupported(c)
        If Not answer.Success Then Return Failure(c, id, state, answer)

        Dim hasPdf = BoolOf(answer.Body, "HasPdf")
        Dim hasLogo = BoolOf(answer.Body, "HasLogo")
        ' The logo upload never changes the row's outcome. Its result only updates LogosSent.
        If logoHash <> "" AndAlso Not hasLogo Then UploadLogo(c, http, context, logoHash)
        ' A link without a PDF stays in 'json', meaning the snapshot alone is on the relay.
        If Not CBool(row("HasPdf")) Then
            Mark(c, id, state, "json", Nothing, False)
            Return Outcome.Done
        End If
        ' The size is checked from the PdfBytes column, so an oversized blob is never loaded.
        If Not IsDBNull(row("PdfBytes")) AndAlso CLng(row("PdfBytes")) > MaxPdfBytes Then
            Mark(c, id, state, "failed", "SHARE_PDF_TOO_LARGE", False)
            Return Outcome.Done
        End If
        If Not hasPdf Then
            Dim pdf = TryCast(Scalar(c, "SELECT Pdf FROM sila_web.ShareLink WHERE ShareLinkID=@i", "@i", id), Byte())
            ' A row flagged HasPdf whose Pdf column is NULL is left as 'json' rather than failed.
            If pdf Is Nothing Then
                Mark(c, id, state, "json", Nothing, False)
                Return Outcome.Done
            End If
            Dim pdfSha = Sha256Hex(pdf)
            ' The SHA-256 of the bytes travels in a request header, so the relay can check the
            ' upload; a mismatch comes back as SHARE_PDF_HASH_MISMATCH.
            Dim pdfAnswer = Send(http, context, HttpMethod.Put, route & "/pdf", Function() BinaryContent(pdf, "application/pdf"), pdfSha)
            If Not pdfAnswer.Success Then Return Failure(c, id, state, pdfAnswer)
        End If
        Mark(c, id, state, "published", Nothing, True)
        Return Outcome.Done
    End Function

    ''' <summary>
    ''' Classifies a failed answer. Session, network, 5xx, 429, 401, 403 and quota failures stop the
    ''' cycle and leave the row untouched. Known permanent codes and 413 mark the row 'failed', and
    ''' anything else marks it 'retry' with the code.
    ''' </summary>
    Private Shared Function Failure(c As SqlConnection, id As Long, state As String, answer As RelayAnswer) As Outcome
        ' The code prefers the server's code, then NETWORK for status 0, then HTTP_<status>. For
        ' example, a 409 with no code becomes HTTP_409 and is marked 'retry'.
        Dim code = If(answer.Code <> "", answer.Code, If(answer.Status = 0, "NETWORK", "HTTP_" & answer.Status.ToString(Globalization.CultureInfo.InvariantCulture)))
        ' Only a refusal during session issue starts the six-hour skip, keyed to the pair recorded
        ' in _sessionRejectKey.
        If answer.FromSession AndAlso code = "OFFSITE_ACTIVATION_REJECTED" Then
            _rejectedKey = _sessionRejectKey
            _rejectedUntilUtc = NowUtc().AddHours(6)
        End If
        If answer.FromSession OrElse answer.Status = 0 OrElse answer.Status >= 500 OrElse answer.Status = 429 OrElse answer.Status = 401 OrElse answer.Status = 403 OrElse code = "SHARE_QUOTA_EXCEEDED" Then
            _lastState = Describe(answer)
            Return Outcome.StopCycle
        End If
        If code = "SHARE_INVALID" OrElse code = "SHARE_EXPIRY_TOO_LONG" OrElse code = "SHARE_PDF_TOO_LARGE" OrElse code = "SHARE_PDF_HASH_MISMATCH" Then
            Mark(c, id, state, "failed", code, False)
            Return Outcome.Done
        End If
        If answer.Status = 413 Then
            Mark(c, id, state, "failed", "SHARE_TOO_LARGE", False)
            Return Outcome.Done
        End If
        Mark(c, id, state, "retry", code, False)
        Return Outcome.Done
    End Function

    ''' <summary>
    ''' Starts the UnsupportedHours window and clears the base, so links fall back to opening inside
    ''' the company network. It returns StopCycle, so SyncCore also backs off.
    ''' </summary>
    Private Shared Function Unsupported(c As SqlConnection) As Outcome
        _unsupportedUntilUtc = NowUtc().AddHours(UnsupportedHours)
        Exec(c, "UPDATE sila_web.Settings SET ShareRelayBase=NULL WHERE Id=1")
        _lastState = "خادم سيلا لا يستقبل روابط العملاء بعد؛ الروابط تفتح داخل شبكة الشركة حتى يُحدَّث الخادم، ويعيد سيلا الفحص تلقائيًا كل 6 ساعات."
        WriteState(c, _lastState, False)
        Return Outcome.StopCycle
    End Function

    ''' <summary>
    ''' Uploads the branding logo at most once per hash per process. The logo must be the single
    ''' Id=1 branding row, PNG or JPEG, no larger than MaxLogoBytes, and its SHA-256 must equal
    ''' logoHash; otherwise nothing is sent. This stops a changed logo from being stored under a
    ''' stale hash.
    ''' </summary>
    Private Shared Sub UploadLogo(c As SqlConnection, http As HttpClient, context As VelratoWebShareRelayContext, logoHash As String)
        ' The lock covers only the set lookup. The database read and the upload run outside it.
        SyncLock LogosSent
            If LogosSent.Contains(logoHash) Then Return
        End SyncLock
        Dim row = Table(c, "SELECT Logo,LogoType FROM sila_web.Branding WHERE Id=1 AND Logo IS NOT NULL")
        If row.Rows.Count <> 1 Then Return
        Dim bytes = TryCast(row.Rows(0)("Logo"), Byte())
        Dim type = Convert.ToString(row.Rows(0)("LogoType"), Globalization.CultureInfo.InvariantCulture)
        If bytes Is Nothing OrElse bytes.Length > MaxLogoBytes OrElse (type <> "image/png" AndAlso type <> "image/jpeg") Then Return
        If Not String.Equals(Sha256Hex(bytes), logoHash, StringComparison.OrdinalIgnoreCase) Then Return
        Dim answer = Send(http, context, HttpMethod.Put, "v1/web/shares/logos/" & logoHash, Function() BinaryContent(bytes, type), Nothing)
        If answer.Success Then
            SyncLock LogosSent
                LogosSent.Add(logoHash)
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Copies relay-side view records into the database, advancing a cursor. The next pull is
    ''' scheduled first, so the interval applies even when this attempt fails. A bare 404 postpones
    ''' polling for UnsupportedHours and still counts as success.
    ''' </summary>
    Private Shared Function PullViews(c As SqlConnection, http As HttpClient, context As VelratoWebShareRelayContext) As Boolean
        _nextViewsUtc = NowUtc().AddSeconds(ViewsEverySeconds)
        Dim after As Long = CLng(Scalar(c, "SELECT ShareRelayViewCursor FROM sila_web.Settings WHERE Id=1"))
        Dim answer = Send(http, context, HttpMethod.Get, "v1/web/shares/views?after=" & after.ToString(Globalization.CultureInfo.InvariantCulture), Nothing, Nothing)
        If answer.Status = 404 AndAlso answer.Code = "" Then
            _nextViewsUtc = NowUtc().AddHours(UnsupportedHours)
            Return True
        ElseIf Not answer.Success OrElse answer.Body Is Nothing Then
            _lastState = Describe(answer)
            Return False
        End If

        Dim views = TryCast(answer.Body.GetValue("Views", StringComparison.OrdinalIgnoreCase), JArray)
        Dim localCursor = after
        If views IsNot Nothing Then
            For Each item In views.OfType(Of JObject)()
                Dim viewId = LongOf(item, "ViewId")
                Dim hash = TextOf(item, "TokenHash").ToLowerInvariant()
                ' Entries at or below the cursor, or with a malformed hash, are skipped without
                ' moving localCursor.
                If viewId <= localCursor OrElse Not Regex.IsMatch(hash, "^[0-9a-f]{64}$") Then Continue For
                Dim viewedUtc As Object = DBNull.Value
                Dim viewed As Date
                ' Times without an offset are taken as UTC. Unparsable text is stored as NULL
                ' rather than failing the view.
                If Date.TryParse(TextOf(item, "ViewedUtc"), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AdjustToUniversal Or Globalization.DateTimeStyles.AssumeUniversal, viewed) Then viewedUtc = viewed
                Exec(c, "EXEC sila_web.v1_share_relay_views @ViewId=@v,@TokenHash=@h,@ViewedUtc=@t,@Device=@d",
                     "@v", viewId, "@h", HexBytes(hash), "@t", viewedUtc, "@d", Clip(TextOf(item, "Device"), 10))
                localCursor = viewId
            Next
        End If
        ' If after=100 and the relay sends views 101, 102 and 103 (bad hash) with Cursor 105, the
        ' procedure records 101 and 102, then is called with ViewId=105 alone to advance the
        ' stored cursor.
        Dim cloudCursor = LongOf(answer.Body, "Cursor")
        If cloudCursor > localCursor Then
            Exec(c, "EXEC sila_web.v1_share_relay_views @ViewId=@v", "@v", cloudCursor)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Serializes one link row and its lines into the JSON envelope that is PUT to the relay.
    ''' Amounts become invariant strings, dates become yyyy-MM-dd, and optional columns that are
    ''' absent become null or false. Lines are trimmed to fit MaxJsonBytes.
    ''' </summary>
    Friend Shared Function BuildPayload(row As DataRow, lines As IList(Of DataRow), logoHash As String) As String
        Dim kind = Convert.ToString(row("Kind"), Globalization.CultureInfo.InvariantCulture)
        Dim hasPdf = CBool(row("HasPdf"))
        Dim linesTruncated = CBool(row("LinesTruncated"))
        Dim fileName As JToken = JValue.CreateNull()
        ' file_name is null without a PDF. With one, an empty FileName falls back to Title (or
        ' "sila") plus "-number" and ".pdf", so Title "Invoice" with number "17" gives
        ' "Invoice-17.pdf".
        If hasPdf Then
            Dim name = TextOf(row, "FileName")
            If name = "" Then
                Dim no = TextOf(row, "DocumentNo")
                name = If(TextOf(row, "Title") = "", "sila", TextOf(row, "Title")) & If(no = "", "", "-" & no) & ".pdf"
            End If
            fileName = New JValue(name)
        End If
        Dim arr As New JArray()
        For Each line In lines
            Dim openable = False
            ' The Openable column is optional; when it is missing or NULL the line is sent as not
            ' openable.
            If line.Table.Columns.Contains("Openable") AndAlso Not IsDBNull(line("Openable")) Then openable = CBool(line("Openable"))
            arr.Add(New JObject From {
                {"no", New JValue(CInt(line("RowNo")))},
                {"date", DateOf(line("LineDate"))},
                {"title", JText(line("Title"))},
                {"detail", JText(line("Detail"))},
                {"unit", JText(line("Unit"))},
                {"quantity", Amount(line("Quantity"))},
                {"price", Amount(line("Price"))},
                {"amount", Amount(line("Amount"))},
                {"debit", Amount(line("Debit"))},
                {"credit", Amount(line("Credit"))},
                {"openable", New JValue(openable)}
            })
        Next
        Dim snapshot As New JObject From {
            {"kind", New JValue(kind)},
            {"availability_state", If(row.Table.Columns.Contains("AvailabilityState"), JText(row("AvailabilityState")), JValue.CreateNull())},
            {"financial_snapshot_ready", New JValue(row.Table.Columns.Contains("FinancialSnapshotReady") AndAlso Not IsDBNull(row("FinancialSnapshotReady")) AndAlso CBool(row("FinancialSnapshotReady")))},
            {"company", New JObject From {
                {"name", New JValue(TextOf(row, "CompanyTitle"))},
                {"subtitle", New JValue(TextOf(row, "CompanySubtitle"))},
                {"address", New JValue(TextOf(row, "CompanyAddress"))},
                {"has_logo", New JValue(logoHash <> "")}
            }},
            {"document", New JObject From {
                {"title", New JValue(TextOf(row, "Title"))},
                {"number", JText(row("DocumentNo"))},
                {"date", DateOf(row("DocumentDate"))},
                {"party", JText(row("PartyName"))},
                {"currency", JText(row("CurrencyName"))},
                {"note", JText(row("Note"))},
                {"from", DateOf(row("FromDate"))},
                {"to", DateOf(row("ToDate"))}
            }},
            {"totals", New JObject From {
                {"total", Amount(row("Total"))},
                {"discount", Amount(row("Discount"))},
                {"net", Amount(row("Net"))},
                {"paid", Amount(row("Paid"))},
                {"remaining", Amount(row("Remaining"))},
                {"opening", Amount(row("OpeningBalance"))},
                {"debit", Amount(row("TotalDebit"))},
                {"credit", Amount(row("TotalCredit"))},
                {"closing", Amount(row("ClosingBalance"))}
            }},
            {"lines", arr},
            {"lines_truncated", New JValue(linesTruncated)},
            {"file_name", fileName}
        }
        ' ExpiresUtc is stamped as UTC whatever Kind the database value had, then formatted with a
        ' trailing Z.
        Dim expires = DateTime.SpecifyKind(CDate(row("ExpiresUtc")), DateTimeKind.Utc)
        Dim envelope As New JObject From {
            {"Kind", New JValue(kind)},
            {"ExpiresUtc", New JValue(expires.ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", Globalization.CultureInfo.InvariantCulture))},
            {"LogoHash", If(logoHash = "", JValue.CreateNull(), New JValue(logoHash))},
            {"Snapshot", snapshot}
        }
        Dim text = envelope.ToString(Formatting.None)
        ' Each pass removes a tenth of the remaining lines (at least one) from the end and flags
        ' lines_truncated. 500 lines drop to 450, then 405, and so on. The loop stops when the
        ' text fits or no lines remain, so a header alone can still exceed the limit.
        While Encoding.UTF8.GetByteCount(text) > MaxJsonBytes AndAlso arr.Count > 0
            Dim remove = Math.Max(1, arr.Count \ 10)
            For i = 1 To remove
                arr.RemoveAt(arr.Count - 1)
            Next
            snapshot("lines_truncated") = New JValue(True)
            text = envelope.ToString(Formatting.None)
        End While
        Return text
    End Function

    Private Shared Function JText(value As Object) As JToken
        If value Is Nothing OrElse IsDBNull(value) Then Return JValue.CreateNull()
        Return New JValue(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Sent as a string from Decimal "G29", which drops trailing zeros without float rounding. A
    ''' value of 1234.5000 becomes "1234.5".
    ''' </summary>
    Private Shared Function Amount(value As Object) As JToken
        If value Is Nothing OrElse IsDBNull(value) Then Return JValue.CreateNull()
        Return New JValue(Convert.ToDecimal(value, Globalization.CultureInfo.InvariantCulture).ToString("G29", Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Only the date part is kept; the time of day is dropped.
    ''' </summary>
    Private Shared Function DateOf(value As Object) As JToken
        If value Is Nothing OrElse IsDBNull(value) Then Return JValue.CreateNull()
        Return New JValue(Convert.ToDateTime(value, Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' A missing column and a NULL both read as "", which lets BuildPayload probe optional columns.
    ''' </summary>
    Private Shared Function TextOf(row As DataRow, column As String) As String
        If Not row.Table.Columns.Contains(column) OrElse IsDBNull(row(column)) Then Return ""
        Return Convert.ToString(row(column), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Fetches pending line-PDF requests and uploads them until the cycle deadline or
    ''' MaxLineRequestsPerCycle successful uploads. Invalid or failed requests do not use up that
    ''' limit. Upload failures only set _lastState and never make this return False; only a failed
    ''' fetch does.
    ''' </summary>
    Private Shared Function PullLineRequests(c As SqlConnection, http As HttpClient, context As VelratoWebShareRelayContext, deadline As Date) As Boolean
        Dim requests = Send(http, context, HttpMethod.Get, "v1/web/shares/line-requests", Nothing, Nothing)
        If requests.Status = 404 AndAlso requests.Code = "" Then Return True
        If Not requests.Success OrElse requests.Body Is Nothing Then
            _lastState = Describe(requests)
            Return False
        End If
        Dim values = TryCast(requests.Body.GetValue("Requests", StringComparison.OrdinalIgnoreCase), JArray)
        If values Is Nothing Then Return True
        Dim handled = 0
        For Each item In values.OfType(Of JObject)()
            If NowUtc() > deadline OrElse handled >= MaxLineRequestsPerCycle Then Exit For
            Dim hash = TextOf(item, "TokenHash").Trim().ToLowerInvariant()
            Dim row As Integer
            If Regex.IsMatch(hash, "^[0-9a-f]{64}$") AndAlso
               Integer.TryParse(TextOf(item, "RowNo"), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, row) AndAlso
               row > 0 AndAlso row <= MaxLineRow AndAlso
               UploadLineDocument(c, http, context, hash, row) Then
                handled += 1
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' First runs the open-line procedure and discards its result. SQL error 51481 makes the
    ''' request count as not handled, while other SQL errors propagate to Sync. It then uploads the
    ''' PDF of that statement line only if it is an invoice or receipt line with a document, on a
    ''' live, unrevoked statement link.
    ''' </summary>
    Private Shared Function UploadLineDocument(c As SqlConnection, http As HttpClient, context As VelratoWebShareRelayContext, hash As String, row As Integer) As Boolean
        Try
            Table(c, "EXEC sila_web.v1_public_share_open_line @TokenHash=@h,@RowNo=@r", "@h", HexBytes(hash), "@r", row)
        Catch ex As SqlException When ex.Number = 51481
            Return False
        End Try
        Dim source = Table(c,
            "SELECT x.Pdf,x.FileName FROM sila_web.ShareLink l JOIN sila_web.ShareLinkLine x ON x.ShareLinkID=l.ShareLinkID AND x.RowNo=@r " &
            "WHERE l.TokenHash=@h AND l.Kind='statement' AND l.RevokedUtc IS NULL AND l.ExpiresUtc>SYSUTCDATETIME() AND x.Family IN('invoice','receipt') AND ISNULL(x.DocumentID,0)>0 AND x.Pdf IS NOT NULL",
            "@h", HexBytes(hash), "@r", row)
        If source.Rows.Count <> 1 Then Return False
        Dim pdf = TryCast(source.Rows(0)("Pdf"), Byte())
        ' An empty, NULL or oversized PDF is skipped without contacting the relay.
        If pdf Is Nothing OrElse pdf.Length = 0 OrElse pdf.Length > MaxPdfBytes Then Return False
        Dim answer = Send(http, context, HttpMethod.Put, "v1/web/shares/" & hash & "/lines/" & row.ToString(Globalization.CultureInfo.InvariantCulture) & "/pdf", Function() BinaryContent(pdf, "application/pdf"), Sha256Hex(pdf))
        If Not answer.Success Then
            _lastState = Describe(answer)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Redirects and proxies are off, and the timeout is 60 seconds. The client disposes its own
    ''' handler but leaves TestHandler alive for reuse.
    ''' </summary>
    Private Shared Function NewClient(serviceUrl As String) As HttpClient
        Dim handler = If(TestHandler, CType(New HttpClientHandler With {.AllowAutoRedirect = False, .UseProxy = False}, HttpMessageHandler))
        Dim client As New HttpClient(handler, TestHandler Is Nothing) With {
            .BaseAddress = SilaCloudPolicy.ServiceUri(serviceUrl),
            .Timeout = TimeSpan.FromSeconds(HttpTimeoutSeconds)
        }
        client.DefaultRequestHeaders.Add("X-Sila-Product", "Sila")
        Return client
    End Function

    Private Shared Function JsonContent(text As String) As HttpContent
        Dim content As New ByteArrayContent(Encoding.UTF8.GetBytes(text))
        content.Headers.ContentType = New MediaTypeHeaderValue("application/json") With {.CharSet = "utf-8"}
        Return content
    End Function

    Private Shared Function BinaryContent(bytes As Byte(), type As String) As HttpContent
        Dim content As New ByteArrayContent(bytes)
        content.Headers.ContentType = New MediaTypeHeaderValue(type)
        Return content
    End Function

    ''' <summary>
    ''' Requests with the cached session. A 429 is retried up to Max429Retries times and a 401 once
    ''' after dropping the session, so the worst case is five requests: three 429s, one 401, then
    ''' the final answer. The body is a factory because each attempt needs fresh content, since the
    ''' content is disposed with its request.
    ''' </summary>
    Private Shared Function Send(http As HttpClient, context As VelratoWebShareRelayContext, method As HttpMethod, route As String, body As Func(Of HttpContent), sha256 As String) As RelayAnswer
        Dim retried As Boolean = False
        Dim pauses As Integer = 0
        Do
            Dim token As String
            Try
                token = SessionToken(http, context)
            Catch ex As RelaySessionException
                ' A refused session returns its answer, marked FromSession, instead of throwing to
                ' the caller.
                Return ex.Answer
            End Try
            Dim answer = Raw(http, method, route, body, token, sha256)
            If answer.Status = 429 AndAlso pauses < Max429Retries Then
                pauses += 1
                Continue Do
            End If
            If answer.Status = 401 AndAlso Not retried Then
                retried = True
                ForgetSession()
                Continue Do
            End If
            Return answer
        Loop
    End Function

    ''' <summary>
    ''' Sends one request synchronously and wraps the outcome in a RelayAnswer. Code is extracted
    ''' from any response text, but Body is parsed only for 2xx: blank or invalid JSON gives an
    ''' empty object. Network failures and timeouts become status 0 with code NETWORK.
    ''' </summary>
    Private Shared Function Raw(http As HttpClient, method As HttpMethod, route As String, body As Func(Of HttpContent), token As String, sha256 As String,
                                Optional cancellation As Threading.CancellationToken = Nothing, Optional pauseOn429 As Boolean = True) As RelayAnswer
        Try
            Using request As New HttpRequestMessage(method, route)
                If body IsNot Nothing Then request.Content = body()
                If token IsNot Nothing Then request.Headers.Authorization = New AuthenticationHeaderValue("Bearer", token)
                If sha256 IsNot Nothing Then request.Headers.Add("X-Sila-Sha256", sha256)
                Using response = http.SendAsync(request, cancellation).GetAwaiter().GetResult()
                    Dim text = response.Content.ReadAsStringAsync().GetAwaiter().GetResult()
                    Dim answer As New RelayAnswer With {.Status = CInt(response.StatusCode), .Code = ServerCode(text)}
                    If answer.Success Then
                        Try
                            If String.IsNullOrWhiteSpace(text) Then
                                answer.Body = New JObject()
                            Else
                                ' DateParseHandling.None keeps date strings as raw text, so TextOf
                                ' returns exactly what the relay sent and PullViews parses it with
                                ' invariant culture.
                                Using jsonReader As New JsonTextReader(New IO.StringReader(text)) With {.DateParseHandling = DateParseHandling.None}
                                    answer.Body = JObject.Load(jsonReader)
                                End Using
                            End If
                        Catch ex As JsonException
                            answer.Body = New JObject()
                        End Try
                    End If
                    ' With pauseOn429 set, the thread sleeps here before returning, so the
                    ' caller's retry is already delayed.
                    If answer.Status = 429 AndAlso pauseOn429 Then Pause(response)
                    Return answer
                End Using
            End Using
        Catch ex As Exception When TypeOf ex Is HttpRequestException OrElse TypeOf ex Is OperationCanceledException OrElse TypeOf ex Is Net.WebException OrElse TypeOf ex Is System.IO.IOException
            Return New RelayAnswer With {.Status = 0, .Code = "NETWORK"}
        End Try
    End Function

    ''' <summary>
    ''' Waits 2 seconds by default, or the Retry-After delta when one is given, capped at 10
    ''' seconds. A Retry-After of 30 seconds waits 10, and a date-form header waits 2.
    ''' </summary>
    Private Shared Sub Pause(response As HttpResponseMessage)
        Dim wait = TimeSpan.FromSeconds(2)
        If response.Headers.RetryAfter IsNot Nothing AndAlso response.Headers.RetryAfter.Delta.HasValue Then wait = response.Headers.RetryAfter.Delta.Value
        If wait > TimeSpan.FromSeconds(10) Then wait = TimeSpan.FromSeconds(10)
        If TestRetryDelay.HasValue Then wait = TestRetryDelay.Value
        If wait > TimeSpan.Zero Then Threading.Thread.Sleep(wait)
    End Sub

    ''' <summary>
    ''' Returns the cached token while the key matches and it has not expired. Otherwise it posts
    ''' the device identity to the session route without a bearer token. An empty token throws
    ''' RelaySessionException: a 2xx with no token becomes 502 OFFSITE_SESSION_EMPTY, so Failure
    ''' stops the cycle.
    ''' </summary>
    Private Shared Function SessionToken(http As HttpClient, context As VelratoWebShareRelayContext, Optional cancellation As Threading.CancellationToken = Nothing) As String
        Dim key = context.ActivationCode & "|" & context.Fingerprint & "|" & context.ServiceUrl
        If _session IsNot Nothing AndAlso String.Equals(_sessionKey, key, StringComparison.Ordinal) AndAlso NowUtc() < _sessionUntilUtc Then Return _session
        Dim body = JsonConvert.SerializeObject(New With {
            context.ActivationCode,
            .DeviceFingerprint = context.Fingerprint,
            .LegacyDeviceFingerprint = context.LegacyFingerprint,
            context.DeviceName
        })
        ' Recorded before the request, so a refusal can be attributed to this activation code and
        ' fingerprint.
        _sessionRejectKey = context.ActivationCode & "|" & context.Fingerprint
        ' The session request goes through Raw directly, so a 401 or 429 here is not retried,
        ' though Raw still pauses on 429.
        Dim answer = Raw(http, HttpMethod.Post, "v1/offsite-backups/sessions", Function() JsonContent(body), Nothing, Nothing, cancellation)
        Dim token = If(answer.Success AndAlso answer.Body IsNot Nothing, TextOf(answer.Body, "sessionToken"), "")
        If token = "" Then
            If answer.Success Then answer = New RelayAnswer With {.Status = 502, .Code = "OFFSITE_SESSION_EMPTY"}
            answer.FromSession = True
            Throw New RelaySessionException(answer)
        End If
        _session = token
        _sessionKey = key
        _sessionUntilUtc = NowUtc().AddMinutes(SessionMinutes)
        Return token
    End Function

    Private Shared Sub ForgetSession()
        _session = Nothing
        _sessionKey = Nothing
        _sessionUntilUtc = Date.MinValue
    End Sub

    ''' <summary>
    ''' Lets other code POST an empty JSON object under this device's session. Without a context it
    ''' returns Applicable=False with Capture's reason. Body keeps its default empty object when the
    ''' answer has none.
    ''' </summary>
    Friend Shared Function PostWithDeviceSession(route As String) As CloudCallAnswer
        Dim reason = ""
        Dim cloud = False
        Dim context = Capture(reason, cloud)
        Dim result As New CloudCallAnswer With {.IsCloudCompany = cloud, .Reason = reason}
        If context Is Nothing Then Return result
        result.Applicable = True
        Using http = NewClient(context.ServiceUrl)
            Dim answer = Send(http, context, HttpMethod.Post, route, Function() JsonContent("{}"), Nothing)
            result.Status = answer.Status
            result.Code = answer.Code
            If answer.Body IsNot Nothing Then result.Body = answer.Body
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Uses a linked token cancelled after BrokerDeadlineSeconds. Cloud companies go through
    ''' SendWithCloudDevice, unless TestCloud forced the cloud result, in which case nothing is
    ''' sent. Devices with a context use SendBroker.
    ''' </summary>
    Friend Shared Function SendWithDeviceSession(method As HttpMethod, route As String, jsonBody As String,
                                                Optional cancellationToken As Threading.CancellationToken = Nothing) As CloudCallAnswer
        Dim reason = ""
        Dim cloud = False
        Dim context = Capture(reason, cloud)
        Dim result As New CloudCallAnswer With {.IsCloudCompany = cloud, .Reason = reason}
        Using deadline = Threading.CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
            deadline.CancelAfter(TimeSpan.FromSeconds(BrokerDeadlineSeconds))
            If context Is Nothing Then
                If cloud AndAlso (Not TestCloud.HasValue OrElse Not TestCloud.Value) Then
                    Return SendWithCloudDevice(method, route, jsonBody, result, deadline.Token)
                End If
                Return result
            End If
            result.Applicable = True
            Dim content As Func(Of HttpContent) = Nothing
            If jsonBody IsNot Nothing Then content = Function() JsonContent(jsonBody)
            Using http = NewClient(context.ServiceUrl)
                Dim answer = SendBroker(http, context, method, route, content, deadline.Token)
                result.Status = answer.Status
                result.Code = answer.Code
                If answer.Body IsNot Nothing Then result.Body = answer.Body
            End Using
        End Using
        Return result
    End Function

    ''' <summary>Returns this device's server session, renewing it when the caller's token was rejected.</summary>
    Friend Shared Function OwnerSessionToken(rejectedToken As String, cancellation As Threading.CancellationToken) As String
        Try
            Dim reason As String = ""
            Dim cloud As Boolean = False
            Dim context = Capture(reason, cloud)
            If context Is Nothing Then Return ""
            ' The cached session is dropped only when it is the token the caller reports as
            ' rejected, so a newer session is not thrown away over a stale rejection.
            If Not String.IsNullOrEmpty(rejectedToken) AndAlso String.Equals(_session, rejectedToken, StringComparison.Ordinal) Then
                ForgetSession()
            End If
            Using http As HttpClient = NewClient(context.ServiceUrl)
                Return SessionToken(http, context, cancellation)
            End Using
        Catch ex As RelaySessionException
            Return ""
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is UriFormatException OrElse TypeOf ex Is OperationCanceledException OrElse TypeOf ex Is HttpRequestException OrElse TypeOf ex Is System.IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Works like Send, but allows one 429 retry and sleeps only on that first 429; a second 429 is
    ''' returned at once. It checks cancellation before each attempt and sends no hash header.
    ''' </summary>
    Private Shared Function SendBroker(http As HttpClient, context As VelratoWebShareRelayContext, method As HttpMethod, route As String,
                                      body As Func(Of HttpContent), cancellation As Threading.CancellationToken) As RelayAnswer
        Dim retried As Boolean = False
        Dim pauses As Integer = 0
        Do
            If cancellation.IsCancellationRequested Then Return New RelayAnswer With {.Status = 0, .Code = "NETWORK"}
            Dim token As String
            Try
                token = SessionToken(http, context, cancellation)
            Catch ex As RelaySessionException
                Return ex.Answer
            End Try
            Dim answer = Raw(http, method, route, body, token, Nothing, cancellation, pauses < 1)
            If answer.Status = 429 AndAlso pauses < 1 Then
                pauses += 1
                Continue Do
            End If
            If answer.Status = 401 AndAlso Not retried Then
                retried = True
                ForgetSession()
                Continue Do
            End If
            Return answer
        Loop
    End Function

    ''' <summary>
    ''' Routes the request through the cloud runtime for cloud companies once it reports ready. A
    ''' normal return is recorded as status 200, and a request exception carries its status and
    ''' server code.
    ''' </summary>
    Private Shared Function SendWithCloudDevice(method As HttpMethod, route As String, jsonBody As String,
                                                result As CloudCallAnswer, cancellation As Threading.CancellationToken) As CloudCallAnswer
        If Not SilaCloudRuntime.IsReady Then
            result.Reason = "هذه شركة سحابية ولم يكتمل ربط هذا الجهاز بسحابة سيلا"
            Return result
        End If
        result.Applicable = True
        Try
            Dim body As Object = Nothing
            If jsonBody IsNot Nothing Then body = JObject.Parse(jsonBody)
            Dim answer As JObject = SilaCloudRuntime.RequestAsync(Of JObject)(method, route, body, cancellation, Nothing, Nothing).GetAwaiter().GetResult()
            result.Status = 200
            If answer IsNot Nothing Then result.Body = answer
        Catch ex As SilaCloudRequestException
            result.Status = ex.StatusCode
            result.Code = If(ex.ServerCode, "")
        Catch ex As Exception When TypeOf ex Is HttpRequestException OrElse TypeOf ex Is OperationCanceledException _
                                    OrElse TypeOf ex Is Net.WebException OrElse TypeOf ex Is System.IO.IOException
            result.Status = 0
            result.Code = "NETWORK"
        End Try
        Return result
    End Function

    Private Shared Function ServerCode(text As String) As String
        ' Matches "error" or "Error" followed by a value of 1–60 uppercase letters, digits or
        ' underscores. {"error":"SHARE_INVALID"} yields SHARE_INVALID, while lowercase codes or
        ' other shapes yield "".
        Dim match = Regex.Match(If(text, ""), """[Ee]rror""\s*:\s*""([A-Z0-9_]{1,60})""")
        Return If(match.Success, match.Groups(1).Value, "")
    End Function

    ''' <summary>
    ''' Known codes get their own messages first, then the status decides. A 403 without a code
    ''' falls through to the generic message with HTTP_403.
    ''' </summary>
    Private Shared Function Describe(answer As RelayAnswer) As String
        Const NextStep = "؛ يعيد سيلا المحاولة تلقائيًا، ولا يلزم أي ضغطة."
        Select Case answer.Code
            Case "OFFSITE_ACTIVATION_REJECTED", "OFFSITE_SESSION_REQUIRED"
                Return "خادم سيلا لم يقبل تفعيل هذا الجهاز للروابط من السحابة (رمز الدعم: " & answer.Code & ")؛ الروابط تفتح داخل شبكة الشركة حتى يُقبل التفعيل."
            Case "SHARE_QUOTA_EXCEEDED"
                Return "امتلأت مساحة روابط هذه الشركة على سحابة سيلا؛ تُنشر الروابط الجديدة حين تنتهي روابط قديمة" & NextStep
        End Select
        If answer.Status = 0 Then Return "تعذر الوصول إلى سحابة سيلا (الإنترنت)" & NextStep
        If answer.Status = 429 Then Return "خادم سيلا يحدّ عدد الطلبات من هذا الجهاز مؤقتًا" & NextStep
        If answer.Status >= 500 Then Return "سحابة سيلا غير متاحة الآن" & NextStep
        Return "رفض خادم سيلا طلب النشر (رمز الدعم: " & If(answer.Code <> "", answer.Code, "HTTP_" & answer.Status.ToString(Globalization.CultureInfo.InvariantCulture)) & ")" & NextStep
    End Function

    ''' <summary>
    ''' Computes min(30, 2^(min(failures,6)-1)): 1, 2, 4, 8 and 16 minutes for one to five failures,
    ''' then 32 capped to 30 from the sixth on.
    ''' </summary>
    Private Shared Function BackoffMinutes() As Integer
        If _failures <= 0 Then Return 1
        Return CInt(Math.Min(30, Math.Pow(2, Math.Min(_failures, 6) - 1)))
    End Function

    Private Shared Sub Backoff()
        _failures += 1
        _nextAttemptUtc = NowUtc().AddMinutes(BackoffMinutes())
    End Sub

    ''' <summary>
    ''' The text is clipped to 400 characters. A failure text equal to the last one written is
    ''' skipped. Success is always written and also stamps ShareRelayUtc.
    ''' </summary>
    Private Shared Sub WriteState(c As SqlConnection, text As String, success As Boolean)
        Dim clipped = Clip(If(text, ""), 400)
        If Not success AndAlso String.Equals(clipped, _writtenState, StringComparison.Ordinal) Then Return
        Exec(c, "UPDATE sila_web.Settings SET ShareRelayState=@s,ShareRelayUtc=CASE WHEN @ok=1 THEN SYSUTCDATETIME() ELSE ShareRelayUtc END WHERE Id=1",
             "@s", clipped, "@ok", success)
        _writtenState = clipped
    End Sub

    ''' <summary>
    ''' COL_LENGTH and OBJECT_ID return NULL for missing objects, so both the settings column and
    ''' the batch procedure must exist.
    ''' </summary>
    Private Shared Function IsInstalled(c As SqlConnection) As Boolean
        Return Not IsDBNull(Scalar(c, "SELECT COL_LENGTH(N'sila_web.Settings',N'ShareRelayEnabled')")) _
            AndAlso Not IsDBNull(Scalar(c, "SELECT OBJECT_ID(N'sila_web.v1_share_relay_batch',N'P')"))
    End Function

    Private Shared Sub Mark(c As SqlConnection, id As Long, expect As String, state As String, errorCode As String, pdfDone As Boolean)
        Exec(c, "EXEC sila_web.v1_share_relay_mark @ShareLinkID=@i,@Expect=@e,@State=@s,@Error=@x,@PdfDone=@p",
             "@i", id, "@e", expect, "@s", state, "@x", If(errorCode IsNot Nothing, Clip(errorCode, 60), Nothing), "@p", pdfDone)
    End Sub

    ''' <summary>
    ''' args alternate parameter name and value, and a trailing unpaired element is ignored. Nothing
    ''' values are sent as DBNull.
    ''' </summary>
    Private Shared Function Command(c As SqlConnection, sql As String, args() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql, c) With {.CommandTimeout = 60}
        For i = 0 To args.Length - 2 Step 2
            cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
        Next
        Return cmd
    End Function

    Private Shared Sub Exec(c As SqlConnection, sql As String, ParamArray args() As Object)
        Using cmd = Command(c, sql, args)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function Scalar(c As SqlConnection, sql As String, ParamArray args() As Object) As Object
        Using cmd = Command(c, sql, args)
            ' A NULL or empty result comes back as DBNull.Value rather than Nothing.
            Return If(cmd.ExecuteScalar(), DBNull.Value)
        End Using
    End Function

    Private Shared Function Table(c As SqlConnection, sql As String, ParamArray args() As Object) As DataTable
        Using cmd = Command(c, sql, args), adapter As New SqlDataAdapter(cmd)
            Dim result As New DataTable
            adapter.Fill(result)
            Return result
        End Using
    End Function

    Private Shared Function Tables(c As SqlConnection, sql As String, ParamArray args() As Object) As DataSet
        Using cmd = Command(c, sql, args), adapter As New SqlDataAdapter(cmd)
            Dim result As New DataSet
            adapter.Fill(result)
            ' Procedures returning a single result set still yield two tables. The added
            ' ShareLinkID column lets SyncCore build its line lookup on the empty second table.
            While result.Tables.Count < 2
                result.Tables.Add(New DataTable)
            End While
            If Not result.Tables(1).Columns.Contains("ShareLinkID") Then result.Tables(1).Columns.Add("ShareLinkID", GetType(Long))
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Produces 64 lowercase hex characters, the same format as the link hashes that the regex
    ''' checks.
    ''' </summary>
    Friend Shared Function Sha256Hex(bytes As Byte()) As String
        Using sha = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(bytes)).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    ''' <summary>
    ''' Two hex characters per byte, so the validated 64-character hashes become 32 bytes for the
    ''' varbinary parameters.
    ''' </summary>
    Private Shared Function HexBytes(hex As String) As Byte()
        Dim result(hex.Length \ 2 - 1) As Byte
        For i = 0 To result.Length - 1
            result(i) = Convert.ToByte(hex.Substring(i * 2, 2), 16)
        Next
        Return result
    End Function

    Private Shared Function Clip(text As String, length As Integer) As String
        If text Is Nothing Then Return Nothing
        Return If(text.Length <= length, text, text.Substring(0, length))
    End Function

    ''' <summary>
    ''' Looks up the name case-insensitively. A missing or JSON null value gives "", and any other
    ''' token is returned through ToString.
    ''' </summary>
    Private Shared Function TextOf(obj As JObject, name As String) As String
        If obj Is Nothing Then Return ""
        Dim value As JToken = obj.GetValue(name, StringComparison.OrdinalIgnoreCase)
        If value Is Nothing OrElse value.Type = JTokenType.Null Then Return ""
        Return value.ToString()
    End Function

    Private Shared Function BoolOf(obj As JObject, name As String) As Boolean
        Dim parsed As Boolean
        ' JSON true prints as "True" and parses. Missing keys or non-boolean text give false.
        Return Boolean.TryParse(TextOf(obj, name), parsed) AndAlso parsed
    End Function

    Private Shared Function LongOf(obj As JObject, name As String) As Long
        Dim parsed As Long
        Return If(Long.TryParse(TextOf(obj, name), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, parsed), parsed, 0L)
    End Function

    ''' <summary>
    ''' Done means the row was handled and counts as progress, Skip means the state was not for this
    ''' cycle, and StopCycle ends the whole cycle with backoff.
    ''' </summary>
    Private Enum Outcome
        Done
        Skip
        StopCycle
    End Enum

    ''' <summary>
    ''' Status 0 means no HTTP response arrived. FromSession marks a failure that came from the
    ''' session request rather than the actual call.
    ''' </summary>
    Private NotInheritable Class RelayAnswer
        Public Status As Integer
        Public Code As String = ""
        Public Body As JObject
        Public FromSession As Boolean
        Public ReadOnly Property Success As Boolean
            Get
                Return Status >= 200 AndAlso Status < 300
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Carries the session refusal out of SessionToken so Send, SendBroker and OwnerSessionToken
    ''' can stop without another request.
    ''' </summary>
    Private NotInheritable Class RelaySessionException
        Inherits Exception
        Public ReadOnly Answer As RelayAnswer
        Public Sub New(answer As RelayAnswer)
            MyBase.New("Sila relay session refused")
            Me.Answer = answer
        End Sub
    End Class

    Friend NotInheritable Class CloudCallAnswer
        Public Applicable As Boolean
        Public IsCloudCompany As Boolean
        Public Reason As String = ""
        Public Status As Integer
        Public Code As String = ""
        Public Body As New JObject
        ''' <summary>
        ''' Requires Applicable as well as a 2xx status, so a call that was never made never counts
        ''' as success.
        ''' </summary>
        Public ReadOnly Property Success As Boolean
            Get
                Return Applicable AndAlso Status >= 200 AndAlso Status < 300
            End Get
        End Property
    End Class

End Class
