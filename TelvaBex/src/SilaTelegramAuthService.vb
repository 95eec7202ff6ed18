' Keeps per-chat login state in memory for Telegram and web chats and turns it into a user context
' for running requests. An unauthenticated chat gets a keyboard of database users. Choosing one
' stores a pending login, the next message is checked as that user's password, and success moves
' the chat into a session that slides forward twelve hours on each use. Each session lookup
' rechecks the captured license selection and, when the access guard flags the chat, the user's
' permission. The three per-chat maps share one lock and expire lazily on access, and
' RunWithAuthenticatedContextAsync projects a session onto module-wide globals, running one action
' at a time.
Imports System.Globalization
Imports System.Linq
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Threading.Tasks
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>
''' All members are shared, so every chat handled by this process reads and writes the same maps.
''' </summary>
Public NotInheritable Class SilaTelegramAuthService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Sliding lifetime of a session: each successful lookup resets ExpiresAt to now plus this many
    ''' hours.
    ''' </summary>
    Private Const AuthSessionHours As Integer = 12
    ''' <summary>
    ''' Fixed lifetime, in minutes, of a pending login and of a deferred post-login request; unlike
    ''' sessions, neither is extended by use.
    ''' </summary>
    Private Const LoginSessionMinutes As Integer = 10
    ''' <summary>
    ''' A pending login is cancelled when its counter reaches this value, which happens on the third
    ''' wrong password.
    ''' </summary>
    Private Const MaxPasswordAttempts As Integer = 3
    ''' <summary>
    ''' Seconds a projected user table in _projectedUsers stays reusable before it is rebuilt from
    ''' the database.
    ''' </summary>
    Private Const ProjectedUserCacheSeconds As Integer = 120

    ''' <summary>
    ''' Guards _sessions, _pendingLogins and _pendingPostLoginRequests. Wherever it is taken
    ''' together with SilaActivationRuntime.LicensePermissionGate, the gate is acquired first; keep
    ''' that order to avoid lock-order deadlocks.
    ''' </summary>
    Private Shared ReadOnly _syncRoot As New Object()
    ''' <summary>
    ''' At most one authenticated session per chat id, replaced by a new login.
    ''' </summary>
    Private Shared ReadOnly _sessions As New Dictionary(Of Long, SilaTelegramAuthSession)()
    ''' <summary>
    ''' Logins waiting for a password, keyed by chat id; choosing a user replaces any earlier
    ''' pending login for the chat.
    ''' </summary>
    Private Shared ReadOnly _pendingLogins As New Dictionary(Of Long, SilaTelegramPendingLogin)()
    ''' <summary>
    ''' At most one deferred message per chat, saved before login so it can be replayed once after a
    ''' successful login.
    ''' </summary>
    Private Shared ReadOnly _pendingPostLoginRequests As New Dictionary(Of Long, SilaTelegramPendingPostLoginRequest)()
    ''' <summary>
    ''' Projection cache keyed by connection string, "|" and user number, holding a UTC expiry and a
    ''' table. It is locked on itself, not on _syncRoot.
    ''' </summary>
    Private Shared ReadOnly _projectedUsers As New Dictionary(Of String, Tuple(Of DateTime, DataTable))(StringComparer.Ordinal)

    Public Shared Function IsAuthCallback(callbackData As String) As Boolean
        ' The test ignores null, surrounding whitespace and letter case, so " AUTH_USER|5" counts
        ' as an auth callback while "auth_user5" does not.
        Return (If(callbackData, "")).Trim().StartsWith("auth_user|", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function HasPendingPassword(chatId As Long) As Boolean
        ' Cleanup runs first, so a pending login whose ten minutes have passed reports False.
        SyncLock _syncRoot
            CleanupExpiredNoLock(Nothing)
            Return _pendingLogins.ContainsKey(chatId)
        End SyncLock
    End Function

    Public Shared Function HasAuthenticatedSession(chatId As Long, Optional logContext As SilaAiLogContext = Nothing) As Boolean
        Dim session As SilaTelegramAuthSession = Nothing
        Return TryGetAuthenticatedSession(chatId, session, logContext)
    End Function

    Public Shared Sub SavePendingPostLoginRequest(chatId As Long, telegramUserId As Long, text As String, Optional logContext As SilaAiLogContext = Nothing)
        ' The text is normalized and trimmed before the emptiness check, so whitespace-only input
        ' stores nothing; chat id 0 is rejected.
        Dim normalizedText As String = SilaResultFormatter.NormalizeIncomingText(If(text, ""), Nothing).Trim()
        If chatId = 0 OrElse normalizedText = "" Then Exit Sub

        ' A zero sender id falls back to the chat id. The request expires on its own clock,
        ' independent of the pending login.
        Dim pending As New SilaTelegramPendingPostLoginRequest() With {
            .ChatId = chatId,
            .TelegramUserId = If(telegramUserId <> 0, telegramUserId, chatId),
            .Text = normalizedText,
            .CreatedAt = Date.Now,
            .ExpiresAt = Date.Now.AddMinutes(LoginSessionMinutes)
        }

        SyncLock _syncRoot
            CleanupExpiredNoLock(logContext)
            ' Indexer assignment rather than Add, so a newer message replaces the older one for
            ' the same chat instead of throwing on a duplicate key.
            _pendingPostLoginRequests(chatId) = pending
        End SyncLock
    End Sub

    ''' <summary>
    ''' The entry is removed under the same lock that reads it, so a saved request is handed out at
    ''' most once even when callers race; expired entries are purged first and never returned.
    ''' </summary>
    Public Shared Function TryConsumePendingPostLoginRequest(chatId As Long, ByRef pendingRequest As SilaTelegramPendingPostLoginRequest, Optional logContext As SilaAiLogContext = Nothing) As Boolean
        pendingRequest = Nothing
        If chatId = 0 Then Return False

        SyncLock _syncRoot
            CleanupExpiredNoLock(logContext)
            If Not _pendingPostLoginRequests.TryGetValue(chatId, pendingRequest) OrElse pendingRequest Is Nothing Then
                Return False
            End If

            ' Failed logins, refused bindings and Logout clear deferred requests elsewhere, while
            ' a successful password leaves the request in place for this call to replay.
            _pendingPostLoginRequests.Remove(chatId)
            Return True
        End SyncLock
    End Function

    Public Shared Sub ClearPendingPostLoginRequest(chatId As Long, Optional logContext As SilaAiLogContext = Nothing)
        If chatId = 0 Then Exit Sub

        SyncLock _syncRoot
            _pendingPostLoginRequests.Remove(chatId)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Works in two stages: the core lookup under the locks (existence, license selection, expiry,
    ''' renewal), then a permission recheck outside _syncRoot when the access guard flags the chat.
    ''' A False result always leaves session as Nothing.
    ''' </summary>
    Public Shared Function TryGetAuthenticatedSession(chatId As Long, ByRef session As SilaTelegramAuthSession, Optional logContext As SilaAiLogContext = Nothing) As Boolean
        session = Nothing
        If chatId = 0 Then Return False

        If Not TryGetAuthenticatedSessionCore(chatId, session, logContext) Then Return False

        ' Guaranteed revocation: once a bot/web permission or company line is
        ' withdrawn, the persisted session must stop being usable immediately.
        If SilaTelegramAccessGuard.NeedsRevalidation(chatId) Then
            ' Web chats are rechecked by user number alone; Telegram chats also pass the Telegram
            ' user id recorded in the session.
            Dim stillAllowed As Boolean = If(
                VelratoAiChannelPolicy.IsWebChat(chatId),
                SilaTelegramAccessGuard.StillAllowedForWeb(session.UserNo),
                SilaTelegramAccessGuard.StillAllowed(session.UserNo, session.TelegramUserId))
            If Not stillAllowed Then
                SyncLock _syncRoot
                    _sessions.Remove(chatId)
                End SyncLock
                SilaTelegramAccessGuard.ForgetRevalidation(chatId)
                SilaAiRuntimeLogger.WriteRuntimeEvent("TELEGRAM_SESSION_REVOKED",
                                                       "أُنهيت جلسة Telegram لأن صلاحية البوت سُحبت أو المعرّف موقوف.",
                                                       New Dictionary(Of String, Object) From {{"chat_id", chatId}, {"user_no", session.UserNo}})
                session = Nothing
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Takes the license gate and then _syncRoot. A session whose license selection no longer
    ''' matches is rejected but not removed from the map, while one past ExpiresAt is removed.
    ''' </summary>
    Private Shared Function TryGetAuthenticatedSessionCore(chatId As Long, ByRef session As SilaTelegramAuthSession, logContext As SilaAiLogContext) As Boolean
        session = Nothing
        SyncLock SilaActivationRuntime.LicensePermissionGate
            SyncLock _syncRoot
                CleanupExpiredNoLock(logContext)
                ' Cleanup has already dropped expired sessions, so a miss covers both a chat that
                ' never logged in and one that expired.
                If Not _sessions.TryGetValue(chatId, session) OrElse session Is Nothing Then
                    Return False
                End If

                ' Fail-closed: a runtime switch never leaves a live worker under
                ' the previous company/account session.
                If (session.LicenseWork IsNot Nothing AndAlso
                    Not SilaActivationRuntime.IsLicenseSelectionCurrent(session.LicenseWork)) OrElse
                   (SilaActivationRuntime.CaptureLicenseWork().Route <> SilaLicenseRoute.Legacy AndAlso
                    session.LicenseWork Is Nothing) Then
                    ' Two cases are rejected: a session bound to a license selection that is no
                    ' longer current, and, under any route other than Legacy, a session holding no
                    ' selection at all.
                    session = Nothing
                    Return False
                End If

                If session.ExpiresAt <= DateTime.Now Then
                    _sessions.Remove(chatId)
                    session = Nothing
                    Return False
                End If

                ' Because of this renewal, a session used every few hours never expires, while one
                ' idle for twelve hours is dropped by the next cleanup.
                session.LastActivityAt = DateTime.Now
                session.ExpiresAt = DateTime.Now.AddHours(AuthSessionHours)
                Return True
            End SyncLock
        End SyncLock
    End Function

    ''' <summary>
    ''' The query returns up to 50 users, but at most 30 buttons are emitted, one per keyboard row.
    ''' Rows with a non-positive number or an empty name are skipped and do not count toward the
    ''' limit.
    ''' </summary>
    Public Shared Function BuildAuthRequiredResponse(chatId As Long, Optional logContext As SilaAiLogContext = Nothing) As TelegramResponse
        Dim users As DataTable = LoadAvailableUsers(logContext)
        If users Is Nothing OrElse users.Rows.Count = 0 Then
            Return New TelegramResponse() With {.Text = "لا يوجد مستخدمو SILA متاحون لتسجيل الدخول.", .ReplyMarkup = Nothing}
        End If

        Dim rows As New List(Of InlineKeyboardButton())()
        Dim count As Integer = 0
        For Each row As DataRow In users.Rows
            If count >= 30 Then Exit For

            Dim userNo As Integer = SafeToInt(row, "UserNo")
            If userNo <= 0 Then Continue For

            Dim userName As String = SafeToString(row, "UserName")
            If userName = "" Then Continue For

            Dim groupName As String = SafeToString(row, "GroupName")
            ' For example, user 7 named "Admin" in group "Managers" gives the label "7 - Admin -
            ' Managers"; without a group, the label stops after the name.
            Dim buttonText As String = userNo.ToString(CultureInfo.InvariantCulture) & " - " & userName
            If groupName <> "" Then buttonText &= " - " & groupName

            ' The payload carries only the user number, e.g. "auth_user|7";
            ' ProcessAuthCallbackResponse reloads everything else from the database.
            Dim callbackData As String = "auth_user|" & userNo.ToString(CultureInfo.InvariantCulture)
            rows.Add({VelratoTelegramInlinePicker.BuildCallbackButton(buttonText, callbackData, logContext)})
            count += 1
        Next

        Dim markup As InlineKeyboardMarkup = Nothing
        If rows.Count > 0 Then
            markup = New InlineKeyboardMarkup(rows)
        End If

        Return New TelegramResponse() With {
            .Text = "يجب تسجيل الدخول أولاً. اختر مستخدم SILA:",
            .ReplyMarkup = markup
        }
    End Function

    ''' <summary>
    ''' The license selection is captured, or taken from the caller, at the start and checked again
    ''' under the gate just before the pending login is stored. A selection that changes in between
    ''' denies the request instead of binding the login to the old selection.
    ''' </summary>
    Public Shared Function ProcessAuthCallbackResponse(chatId As Long, callbackData As String, Optional logContext As SilaAiLogContext = Nothing, Optional telegramUserId As Long = 0, Optional licenseWork As SilaLicenseWork = Nothing) As TelegramResponse
        licenseWork = If(licenseWork, SilaActivationRuntime.CaptureLicenseWork())
        ' Callback IDs are attacker-controlled from the client; resolve every
        ' permission from DB under the request-bound selected line.
        If Not SilaActivationRuntime.IsLicenseSelectionCurrent(licenseWork) OrElse
           (licenseWork.Route <> SilaLicenseRoute.Legacy AndAlso telegramUserId <= 0) Then
            Return SilaAiOrchestrator.ResourceDeniedResponse()
        End If
        ' Only the shape is checked here, not the prefix: "auth_user|7" yields two parts and user
        ' 7, while "auth_user|7|x", "auth_user|abc" and "auth_user|0" redraw the picker.
        Dim parts As String() = (If(callbackData, "")).Split("|"c)
        Dim userNo As Integer = 0
        If parts.Length <> 2 OrElse Not Integer.TryParse(parts(1), userNo) OrElse userNo <= 0 Then
            Return BuildAuthRequiredResponse(chatId, logContext)
        End If

        ' The user is reread with the same status filters the picker used, so a user disabled
        ' after the keyboard was drawn is refused here.
        Dim userRow As DataRow = LoadUserRow(userNo, logContext)
        If userRow Is Nothing Then
            Return New TelegramResponse() With {
                .Text = "المستخدم المختار غير متاح. اختر مستخدماً آخر.",
                .ReplyMarkup = BuildAuthRequiredResponse(chatId, logContext).ReplyMarkup
            }
        End If

        Dim pending As New SilaTelegramPendingLogin() With {
            .LicenseWork = licenseWork,
            .ChatId = chatId,
            .TelegramUserId = If(telegramUserId <> 0, telegramUserId, chatId),
            .UserNo = userNo,
            .UserName = SafeToString(userRow, "UserName"),
            .GroupNo = SafeToInt(userRow, "UserGroupNo"),
            .GroupName = SafeToString(userRow, "GroupName"),
            .Attempts = 0,
            .ExpiresAt = DateTime.Now.AddMinutes(LoginSessionMinutes)
        }

        ' A login already waiting for its password must be rebound immediately,
        ' so the old selected line cannot consume it or the password message.
        SyncLock SilaActivationRuntime.LicensePermissionGate
            If Not SilaActivationRuntime.IsLicenseSelectionCurrent(licenseWork) Then
                Return SilaAiOrchestrator.ResourceDeniedResponse()
            End If
            SyncLock _syncRoot
                _pendingLogins(chatId) = pending
                ' Storing a pending login also drops the chat's current session, so picking a user
                ' ends the previous login at once.
                _sessions.Remove(chatId)
            End SyncLock
        End SyncLock
        Return New TelegramResponse() With {.Text = "أدخل كلمة المرور للمستخدم: " & pending.UserName, .ReplyMarkup = Nothing}
    End Function

    ''' <summary>
    ''' Returns False only when the chat has no live pending login, letting the caller treat the
    ''' text as an ordinary message; every other outcome returns True with a response. Steps run in
    ''' this order: sender and license check, lockout, user reload, password compare, bot
    ''' permission, binding, then commit under the locks.
    ''' </summary>
    Public Shared Function TryProcessPasswordMessage(chatId As Long,
                                                     passwordText As String,
                                                     Optional logContext As SilaAiLogContext = Nothing,
                                                     Optional ByRef response As TelegramResponse = Nothing,
                                                     Optional telegramUserId As Long = 0) As Boolean
        response = Nothing
        Dim pending As SilaTelegramPendingLogin = Nothing

        ' The pending record is read under the lock but used after it is released, so the database
        ' and guard calls below do not hold up other chats.
        SyncLock _syncRoot
            CleanupExpiredNoLock(logContext)
            If Not _pendingLogins.TryGetValue(chatId, pending) OrElse pending Is Nothing Then
                Return False
            End If
        End SyncLock
        ' The same check is repeated under the gate just before commit, because the license
        ' selection can change while the calls below run.
        If Not IsPendingSenderCurrent(pending, telegramUserId) Then
            response = SilaAiOrchestrator.ResourceDeniedResponse()
            Return True
        End If

        ' Failures and lockouts are tracked per Telegram user, falling back to the chat id when no
        ' user id was recorded.
        Dim sessionUserId As Long = If(pending.TelegramUserId <> 0, pending.TelegramUserId, chatId)
        Dim block As String = ""
        If SilaTelegramAccessGuard.IsLockedOut(sessionUserId, block) Then
            response = New TelegramResponse() With {.Text = block, .ReplyMarkup = Nothing}
            Return True
        End If

        ' The user is reloaded rather than trusting data captured at selection, so a changed
        ' password or a newly disabled user takes effect. A vanished user clears the chat's
        ' pending state and redraws the picker.
        Dim userRow As DataRow = LoadUserRow(pending.UserNo, logContext)
        If userRow Is Nothing Then
            SyncLock _syncRoot
                _pendingLogins.Remove(chatId)
                _pendingPostLoginRequests.Remove(chatId)
            End SyncLock
            response = BuildAuthRequiredResponse(chatId, logContext)
            Return True
        End If

        ' Surrounding whitespace is trimmed, so " secret " matches a stored "secret"; SafeToString
        ' trims the stored value too.
        Dim password As String = (If(passwordText, "")).Trim()
        Dim expectedPassword As String = SafeToString(userRow, "UserPassword")
        ' An empty password counts as a failure and is registered with the access guard like any
        ' wrong one.
        If password = "" OrElse Not PasswordsMatch(password, expectedPassword) Then
            SilaTelegramAccessGuard.RegisterFailure(sessionUserId, chatId)
            pending.Attempts += 1
            ' With MaxPasswordAttempts at 3, the first two wrong passwords move Attempts from 0 to
            ' 1 and from 1 to 2 with a retry message. The third makes it 3 and cancels the login
            ' together with any deferred request.
            If pending.Attempts >= MaxPasswordAttempts Then
                SyncLock _syncRoot
                    _pendingLogins.Remove(chatId)
                    _pendingPostLoginRequests.Remove(chatId)
                End SyncLock
                response = New TelegramResponse() With {
                    .Text = "تم إلغاء تسجيل الدخول بعد محاولات خاطئة. اختر المستخدم مرة أخرى.",
                    .ReplyMarkup = BuildAuthRequiredResponse(chatId, logContext).ReplyMarkup
                }
            Else
                SyncLock _syncRoot
                    _pendingLogins(chatId) = pending
                End SyncLock
                response = New TelegramResponse() With {.Text = "كلمة المرور غير صحيحة. حاول مرة أخرى.", .ReplyMarkup = Nothing}
            End If
            Return True
        End If

        ' Successful authentication above proves Telegram identity; now enforce
        ' the company/platform binding before any authenticated session exists.
        SilaTelegramAccessGuard.ClearFailures(sessionUserId)
        If Not SilaTelegramAccessGuard.HasBotPermission(userRow, pending.UserNo) Then
            SyncLock _syncRoot
                _pendingLogins.Remove(chatId)
                _pendingPostLoginRequests.Remove(chatId)
            End SyncLock
            response = New TelegramResponse() With {
                .Text = "لا تملك صلاحية استخدام بوت سيلا على تيليجرام. اطلبها من مدير النظام (الصلاحيات ← بوت سيلا على تيليجرام).",
                .ReplyMarkup = Nothing
            }
            Return True
        End If

        ' A Nothing result from EvaluateBinding counts as allowed; only an explicit refusal stops
        ' the login, and its message is shown unchanged.
        Dim binding = SilaTelegramAccessGuard.EvaluateBinding(sessionUserId, chatId, pending.UserNo, pending.UserName)
        If binding IsNot Nothing AndAlso Not binding.Allowed Then
            SyncLock _syncRoot
                _pendingLogins.Remove(chatId)
                _pendingPostLoginRequests.Remove(chatId)
            End SyncLock
            response = New TelegramResponse() With {.Text = binding.MessageText, .ReplyMarkup = Nothing}
            Return True
        End If

        ' The session takes the license selection captured when the user was picked, and the gate
        ' check below confirms it is still current.
        Dim session As SilaTelegramAuthSession = BuildSessionFromUserRow(chatId, userRow, pending.TelegramUserId)
        session.LicenseWork = pending.LicenseWork
        SilaTelegramAccessGuard.ForgetRevalidation(chatId)
        SyncLock SilaActivationRuntime.LicensePermissionGate
            If Not IsPendingSenderCurrent(pending, telegramUserId) Then
                response = SilaAiOrchestrator.ResourceDeniedResponse()
                Return True
            End If
            SyncLock _syncRoot
                Dim current As SilaTelegramPendingLogin = Nothing
                ' Reference comparison: if another tap replaced the pending login while the
                ' password was being checked, this older attempt is denied and creates no session.
                If Not _pendingLogins.TryGetValue(chatId, current) OrElse current IsNot pending Then
                    response = SilaAiOrchestrator.ResourceDeniedResponse()
                    Return True
                End If
                ' The pending login is consumed, but the deferred request is left for
                ' TryConsumePendingPostLoginRequest to replay.
                _sessions(chatId) = session
                _pendingLogins.Remove(chatId)
            End SyncLock
        End SyncLock

        response = New TelegramResponse() With {
            .Text = "تم تسجيل الدخول بنجاح باسم: " & session.UserName,
            .ReplyMarkup = Nothing
        }
        Return True
    End Function

    ''' <summary>
    ''' Compares every position up to the longer length without stopping at the first difference;
    ''' missing characters count as 0. For example, "abc" against "abd" ends with diff = 99 Xor 100
    ''' = 7, giving False, and "ab" against "abc" starts with diff = 2 Xor 3 = 1, so it can never
    ''' return True.
    ''' </summary>
    Private Shared Function PasswordsMatch(supplied As String, expected As String) As Boolean
        Dim a As String = If(supplied, "")
        Dim b As String = If(expected, "")
        Dim diff As Integer = a.Length Xor b.Length
        Dim length As Integer = [Math].Max(a.Length, b.Length)
        For i As Integer = 0 To length - 1
            Dim ca As Integer = If(i < a.Length, AscW(a(i)), 0)
            Dim cb As Integer = If(i < b.Length, AscW(b(i)), 0)
            diff = diff Or (ca Xor cb)
        Next
        Return diff = 0
    End Function

    ''' <summary>
    ''' Under the Legacy route the sender is not compared: a pending login with no captured
    ''' selection, or with one still current, passes. Under any other route, it needs a captured,
    ''' still-current selection and a positive sender id equal to the one stored at selection.
    ''' </summary>
    Private Shared Function IsPendingSenderCurrent(pending As SilaTelegramPendingLogin, telegramUserId As Long) As Boolean
        If pending Is Nothing Then Return False
        If SilaActivationRuntime.CaptureLicenseWork().Route = SilaLicenseRoute.Legacy Then
            Return pending.LicenseWork Is Nothing OrElse SilaActivationRuntime.IsLicenseSelectionCurrent(pending.LicenseWork)
        End If
        ' Interactive flows without Telegram identity must never bind to the
        ' active line; otherwise a later-selected company could inherit them.
        Return pending.LicenseWork IsNot Nothing AndAlso
               SilaActivationRuntime.IsLicenseSelectionCurrent(pending.LicenseWork) AndAlso
               telegramUserId > 0 AndAlso pending.TelegramUserId = telegramUserId
    End Function

    ''' <summary>
    ''' The history entry is written first, then the session, pending login and deferred request are
    ''' dropped together. A chat with nothing stored still gets the same confirmation.
    ''' </summary>
    Public Shared Function Logout(chatId As Long, Optional logContext As SilaAiLogContext = Nothing) As TelegramResponse
        SilaUserHistoryService.WriteTelegramHistory(0, 0, "تسجيل خروج Telegram AI", "تسجيل خروج عبر الذكاء الاصطناعي سيلا من Telegram", logContext)

        SyncLock _syncRoot
            _sessions.Remove(chatId)
            _pendingLogins.Remove(chatId)
            _pendingPostLoginRequests.Remove(chatId)
        End SyncLock

        Return New TelegramResponse() With {.Text = "تم تسجيل الخروج.", .ReplyMarkup = Nothing}
    End Function

    ''' <summary>
    ''' Opens an authenticated session for a web chat that is bound to the
    ''' given user, built from the user's permission row in the database.
    ''' </summary>
    Friend Shared Function OpenTrustedWebSession(chatId As Long, userNo As Integer, licenseWork As SilaLicenseWork, Optional logContext As SilaAiLogContext = Nothing) As SilaTelegramAuthSession
        ' Refused unless chatId is a web chat bound to exactly this user number and the user still
        ' passes LoadUserRow's filters; no password step is involved.
        If userNo <= 0 OrElse Not VelratoAiChannelPolicy.IsWebChat(chatId) OrElse
           VelratoAiChannelPolicy.WebUserNo(chatId) <> userNo Then
            Return Nothing
        End If
        Dim userRow As DataRow = LoadUserRow(userNo, logContext)
        If userRow Is Nothing Then Return Nothing
        Dim session As SilaTelegramAuthSession = BuildSessionFromUserRow(chatId, userRow, chatId)
        ' BuildSessionFromUserRow copies every column that converts to an integer, so a numeric
        ' password such as "1234" would otherwise sit among the permission values.
        session.SecurityValues.Remove("UserPassword")
        session.LicenseWork = licenseWork
        SilaTelegramAccessGuard.ForgetRevalidation(chatId)
        ' See the Telegram path: the session projection and pending login state
        ' must commit under the same company snapshot.
        SyncLock SilaActivationRuntime.LicensePermissionGate
            ' As on the Telegram path, any pending login and deferred request for the chat are
            ' discarded, so a web session never replays earlier text.
            SyncLock _syncRoot
                _sessions(chatId) = session
                _pendingLogins.Remove(chatId)
                _pendingPostLoginRequests.Remove(chatId)
            End SyncLock
        End SyncLock
        Return session
    End Function

    ''' <summary>
    ''' A missing session, a missing map or an unknown name all yield defaultValue; a null name is
    ''' looked up as "".
    ''' </summary>
    Friend Shared Function GetSecurityValue(session As SilaTelegramAuthSession, permissionName As String, Optional defaultValue As Integer = 0) As Integer
        If session Is Nothing OrElse session.SecurityValues Is Nothing Then Return defaultValue

        Dim value As Integer = 0
        If session.SecurityValues.TryGetValue(If(permissionName, ""), value) Then
            Return value
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' Writes module-wide globals in TelvaBexModule. It is called only from
    ''' RunWithAuthenticatedContextAsync, whose semaphore keeps two chats from interleaving these
    ''' writes.
    ''' </summary>
    Private Shared Sub ApplyGlobalUserContext(session As SilaTelegramAuthSession, logContext As SilaAiLogContext)
        If session Is Nothing Then Exit Sub

        ' Including the connection string keeps one database's projection from being reused for
        ' another.
        Dim projectionKey As String = SilaSqlExecutor.GetConnectionString() & "|" & session.UserNo.ToString(CultureInfo.InvariantCulture)
        Dim cachedUser As Tuple(Of DateTime, DataTable) = Nothing
        SyncLock _projectedUsers
            ' Expired entries are ignored but left in place until the next miss for the same key
            ' overwrites them.
            If Not _projectedUsers.TryGetValue(projectionKey, cachedUser) OrElse cachedUser.Item1 <= DateTime.UtcNow Then
                cachedUser = Nothing
            End If
        End SyncLock
        If cachedUser IsNot Nothing Then
            ' A copy is handed out each time, so changes made through the globals during a request
            ' never alter the cached table. The cached table already carries
            ' SilaLegacyPermissionProjection's changes, so the projection is not applied again
            ' here.
            TelvaBexModule.UserDt = cachedUser.Item2.Copy()
            TelvaBexModule.UserDr = TelvaBexModule.UserDt.Rows(0)
        Else
            Dim userSecurityRow As DataRow = LoadUserSecurityData(session.UserNo, logContext)
            If userSecurityRow IsNot Nothing Then
                TelvaBexModule.UserDt = userSecurityRow.Table
                TelvaBexModule.UserDr = userSecurityRow
                SilaLegacyPermissionProjection.Apply(TelvaBexModule.UserDr, session.UserNo)
                SyncLock _projectedUsers
                    ' The copy is taken after the projection runs, which is why the cached path
                    ' can skip it.
                    _projectedUsers(projectionKey) = Tuple.Create(DateTime.UtcNow.AddSeconds(ProjectedUserCacheSeconds), TelvaBexModule.UserDt.Copy())
                End SyncLock
            End If
        End If

        ' Program settings are not cached and are reloaded on every call; ProgDr is assigned only
        ' when a row exists.
        TelvaBexModule.ProgDt = LoadProgramSetting(session.GroupNo, logContext)
        If TelvaBexModule.ProgDt IsNot Nothing AndAlso TelvaBexModule.ProgDt.Rows.Count > 0 Then
            TelvaBexModule.ProgDr = TelvaBexModule.ProgDt.Rows(0)
            ReplaceDbNullValues(TelvaBexModule.ProgDt)
        End If

        TelvaBexModule.User = session.UserNo.ToString(CultureInfo.InvariantCulture)
        TelvaBexModule.UserCaption = session.UserName
    End Sub

    ''' <summary>
    ''' A zero sender id falls back to the chat id. Every column that converts to an integer
    ''' (numbers, booleans, numeric text) becomes a SecurityValues entry named after that column,
    ''' identity columns such as UserNo included. When names repeat, the first column wins.
    ''' </summary>
    Private Shared Function BuildSessionFromUserRow(chatId As Long, userRow As DataRow, Optional telegramUserId As Long = 0) As SilaTelegramAuthSession
        Dim session As New SilaTelegramAuthSession() With {
            .ChatId = chatId,
            .TelegramUserId = If(telegramUserId <> 0, telegramUserId, chatId),
            .UserNo = SafeToInt(userRow, "UserNo"),
            .UserName = SafeToString(userRow, "UserName"),
            .GroupNo = SafeToInt(userRow, "UserGroupNo"),
            .GroupName = SafeToString(userRow, "GroupName"),
            .StoreID = SafeToInt(userRow, "StoreID"),
            .TreeCostID = SafeToInt(userRow, "TreeCostID"),
            .KhazenaID = SafeToInt(userRow, "KhazenaID"),
            .CardKhazenaID = SafeToInt(userRow, "CardKhazenaID"),
            .LoginAt = DateTime.Now,
            .LastActivityAt = DateTime.Now,
            .ExpiresAt = DateTime.Now.AddHours(AuthSessionHours)
        }

        ' Fallback for a zero UserGroupNo, reading a GroupNo column when one is present, such as
        ' one brought in by the s.* part of LoadUserRow.
        If session.GroupNo = 0 Then
            session.GroupNo = SafeToInt(userRow, "GroupNo")
        End If

        For Each column As DataColumn In userRow.Table.Columns
            Dim permissionValue As Integer = 0
            If SilaTelegramAuthService.TryConvertSecurityInteger(userRow(column), permissionValue) AndAlso
               Not session.SecurityValues.ContainsKey(column.ColumnName) Then
                session.SecurityValues.Add(column.ColumnName, permissionValue)
            End If
        Next

        Return session
    End Function

    ''' <summary>
    ''' Status filters are added only for columns TblUser actually has, so the same query runs
    ''' against schemas with or without them.
    ''' </summary>
    Private Shared Function LoadAvailableUsers(logContext As SilaAiLogContext) As DataTable
        Dim conditions As New List(Of String)() From {
            "ISNULL(CONVERT(NVARCHAR(200), u.UserName), N'') <> N''"
        }

        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblUser", "Del") Then
            ' A NULL flag defaults to 0, so only an explicit 1 excludes a user here and in the
            ' Hide, Stop and IsStop checks below.
            conditions.Add("ISNULL(u.Del, 0) <> 1")
        End If

        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblUser", "Hide") Then
            conditions.Add("ISNULL(u.Hide, 0) <> 1")
        End If

        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblUser", "Stop") Then
            conditions.Add("ISNULL(u.Stop, 0) <> 1")
        End If

        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblUser", "IsStop") Then
            conditions.Add("ISNULL(u.IsStop, 0) <> 1")
        End If

        ' Active is the reverse case: NULL defaults to 1, so only an explicit 0 excludes a user.
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblUser", "Active") Then
            conditions.Add("ISNULL(u.Active, 1) <> 0")
        End If

        ' Only fixed column names are concatenated into the statement. Ordering by name, then
        ' number, gives the picker a stable first 30.
        Dim sql As String = "SELECT TOP 50
  u.UserNo,
  u.UserName,
  u.GroupNo AS UserGroupNo,
  ISNULL(s.GroupName, N'') AS GroupName
FROM TblUser u
LEFT JOIN TblSecurity s ON s.GroupNo = u.GroupNo
WHERE " & String.Join(" AND ", conditions.ToArray()) & "
ORDER BY u.UserName, u.UserNo"

        Return SilaSqlExecutor.ExecuteLookup(sql, New SqlParameter() {}, logContext)
    End Function

    ''' <summary>
    ''' Returns Nothing for a non-positive number, a filtered-out user or no match. TblSecurity's
    ''' columns are appended through s.*, which is how per-group permissions reach
    ''' BuildSessionFromUserRow, and NULLs are replaced before the row is returned.
    ''' </summary>
    Private Shared Function LoadUserRow(userNo As Integer, logContext As SilaAiLogContext) As DataRow
        If userNo <= 0 Then Return Nothing

        Dim conditions As New List(Of String)() From {
            "u.UserNo = @user_no"
        }

        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblUser", "Del") Then
            conditions.Add("ISNULL(u.Del, 0) <> 1")
        End If

        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblUser", "Hide") Then
            conditions.Add("ISNULL(u.Hide, 0) <> 1")
        End If

        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblUser", "Stop") Then
            conditions.Add("ISNULL(u.Stop, 0) <> 1")
        End If

        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblUser", "IsStop") Then
            conditions.Add("ISNULL(u.IsStop, 0) <> 1")
        End If

        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblUser", "Active") Then
            conditions.Add("ISNULL(u.Active, 1) <> 0")
        End If

        Dim sql As String = "SELECT TOP 1
  u.UserNo,
  u.UserName,
  u.UserPassword,
  u.GroupNo AS UserGroupNo,
  ISNULL(s.GroupName, N'') AS GroupName,
  ISNULL(u.StoreID, 0) AS StoreID,
  ISNULL(u.TreeCostID, 0) AS TreeCostID,
  ISNULL(u.KhazenaID, 0) AS KhazenaID,
  ISNULL(u.CardKhazenaID, 0) AS CardKhazenaID,
  s.*
FROM TblUser u
LEFT JOIN TblSecurity s ON s.GroupNo = u.GroupNo
WHERE " & String.Join(" AND ", conditions.ToArray())

        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
            sql,
            New SqlParameter() {
                New SqlParameter("@user_no", SqlDbType.Int) With {.Value = userNo}
            },
            logContext)
        If dt.Rows.Count = 0 Then Return Nothing

        ReplaceDbNullValues(dt)
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Unlike LoadUserRow, this applies no status filters and uses an inner join, so a user whose
    ''' group has no TblSecurity row yields Nothing.
    ''' </summary>
    Private Shared Function LoadUserSecurityData(userNo As Integer, logContext As SilaAiLogContext) As DataRow
        Dim sql As String = "SELECT TOP 1 *
FROM TblSecurity a
JOIN TblUser b ON a.GroupNo = b.GroupNo
WHERE b.UserNo = @user_no"

        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
            sql,
            New SqlParameter() {
                New SqlParameter("@user_no", SqlDbType.Int) With {.Value = userNo}
            },
            logContext)
        If dt.Rows.Count = 0 Then Return Nothing

        ReplaceDbNullValues(dt)
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Uses the group's first settings row by IDNumber, falling back to the table's overall first
    ''' row when the group has none. ISNULL maps a NULL ProgGroupNo to 0, so group 0 matches those
    ''' rows.
    ''' </summary>
    Private Shared Function LoadProgramSetting(groupNo As Integer, logContext As SilaAiLogContext) As DataTable
        Dim sql As String = "SELECT TOP 1 *
FROM TblProgSetting
WHERE ISNULL(ProgGroupNo, 0) = @group_no
ORDER BY IDNumber"

        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
            sql,
            New SqlParameter() {
                New SqlParameter("@group_no", SqlDbType.Int) With {.Value = groupNo}
            },
            logContext)

        If dt.Rows.Count = 0 Then
            dt = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1 * FROM TblProgSetting ORDER BY IDNumber", New SqlParameter() {}, logContext)
        End If

        ReplaceDbNullValues(dt)
        Return dt
    End Function

    ''' <summary>
    ''' The caller must hold _syncRoot. Keys are collected first and removed in a second pass,
    ''' because removing from a Dictionary while enumerating it throws InvalidOperationException;
    ''' null entries are purged along with expired ones.
    ''' </summary>
    Private Shared Sub CleanupExpiredNoLock(logContext As SilaAiLogContext)
        Dim now As DateTime = DateTime.Now
        Dim expiredSessions As New List(Of Long)()
        For Each item As KeyValuePair(Of Long, SilaTelegramAuthSession) In _sessions
            If item.Value Is Nothing OrElse item.Value.ExpiresAt <= now Then
                expiredSessions.Add(item.Key)
            End If
        Next
        For Each chatId As Long In expiredSessions
            Dim expiredSession As SilaTelegramAuthSession = _sessions(chatId)
            _sessions.Remove(chatId)
        Next

        Dim expired As New List(Of Long)()
        For Each item As KeyValuePair(Of Long, SilaTelegramPendingLogin) In _pendingLogins
            If item.Value Is Nothing OrElse item.Value.ExpiresAt <= now Then
                expired.Add(item.Key)
            End If
        Next

        For Each chatId As Long In expired
            _pendingLogins.Remove(chatId)
        Next

        Dim expiredRequests As New List(Of Long)()
        For Each item As KeyValuePair(Of Long, SilaTelegramPendingPostLoginRequest) In _pendingPostLoginRequests
            If item.Value Is Nothing OrElse item.Value.ExpiresAt <= now Then
                expiredRequests.Add(item.Key)
            End If
        Next

        For Each expiredChatId As Long In expiredRequests
            _pendingPostLoginRequests.Remove(expiredChatId)
        Next
    End Sub

    ''' <summary>
    ''' Rewrites DBNull in place by column type: "" for strings, DateTime.MinValue for dates, False
    ''' for booleans and 0 for other types, while byte arrays stay DBNull. A NULL decimal column
    ''' therefore reads back as 0.
    ''' </summary>
    Friend Shared Sub ReplaceDbNullValues(dt As DataTable)
        If dt Is Nothing Then Exit Sub

        For Each tableRow As DataRow In dt.Rows
            For Each col As DataColumn In dt.Columns
                If tableRow(col) Is DBNull.Value Then
                    If col.DataType Is GetType(String) Then
                        tableRow(col) = ""
                    ElseIf col.DataType Is GetType(Date) Then
                        tableRow(col) = DateTime.MinValue
                    ElseIf col.DataType Is GetType(Boolean) Then
                        tableRow(col) = False
                    ElseIf col.DataType Is GetType(Byte()) Then
                        ' keep binary null
                    Else
                        tableRow(col) = 0
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' A missing row, table or column, DBNull or a conversion error returns "" instead of throwing;
    ''' other values are converted with invariant culture and trimmed.
    ''' </summary>
    Private Shared Function SafeToString(row As DataRow, columnName As String) As String
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return ""
            If row(columnName) Is DBNull.Value Then Return ""
            Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Parses invariant text with NumberStyles.Any, so "12.0" gives 12, while "12.5" or a value
    ''' beyond Integer's range gives 0; every failure path returns 0.
    ''' </summary>
    Private Shared Function SafeToInt(row As DataRow, columnName As String) As Integer
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return 0
            If row(columnName) Is DBNull.Value Then Return 0
            Dim value As Integer = 0
            If Integer.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, value) Then
                Return value
            End If
        Catch
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Booleans map to 1 or 0. Other values are parsed as Decimal from invariant text and truncated
    ''' toward zero, so "2.9" gives 2 and "-1.5" gives -1. Empty text, non-numeric text and overflow
    ''' return False, which keeps such columns out of SecurityValues.
    ''' </summary>
    Private Shared Function TryConvertSecurityInteger(value As Object, ByRef result As Integer) As Boolean
        result = 0
        If value Is Nothing OrElse value Is DBNull.Value Then Return False

        Try
            If TypeOf value Is Boolean Then
                result = If(CBool(value), 1, 0)
                Return True
            End If

            Dim rawText As String = Convert.ToString(value, CultureInfo.InvariantCulture).Trim()
            If rawText = "" Then Return False

            Dim decimalValue As Decimal = 0D
            If Decimal.TryParse(rawText, NumberStyles.Any, CultureInfo.InvariantCulture, decimalValue) Then
                result = CInt([Math].Truncate(decimalValue))
                Return True
            End If
        Catch
        End Try

        Return False
    End Function

    ''' <summary>
    ''' A single-slot semaphore, so only one authenticated action runs at a time across all chats,
    ''' because ApplyGlobalUserContext writes shared globals.
    ''' </summary>
    Private Shared ReadOnly _runtimeContextLock As New SemaphoreSlim(1, 1)

    ''' <summary>
    ''' Applies the authenticated session's user, permissions and program
    ''' settings, then runs the action one request at a time.
    ''' </summary>
    Public Shared Async Function RunWithAuthenticatedContextAsync(Of T)(chatId As Long, logContext As SilaAiLogContext, action As Func(Of Task(Of T))) As Task(Of T)
        ' A null action yields Nothing, the default of T.
        If action Is Nothing Then Return Nothing

        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetAuthenticatedSession(chatId, session, logContext) Then
            ' Fail-closed: never fall back to ambient company data or super-admin
            ' permissions when a Telegram runtime action is unauthenticated.
            Throw New UnauthorizedAccessException("Telegram authentication expired before execution.")
        End If

        ' The session is checked once before waiting, to fail fast, and again after the semaphore
        ' is acquired, because it may have expired, been revoked or lost its license selection
        ' while queued. Both checks also renew the sliding expiry.
        Await _runtimeContextLock.WaitAsync().ConfigureAwait(False)
        Dim isolated As IDisposable = SilaExecutionUserContext.BeginIsolatedScope()
        Try
            If Not TryGetAuthenticatedSession(chatId, session, logContext) Then
                Throw New UnauthorizedAccessException("Telegram company/session changed before execution.")
            End If
            ApplyGlobalUserContext(session, logContext)
            SilaPermissionService.SetCurrentChatId(chatId)
            Return Await action().ConfigureAwait(False)
        Finally
            SilaPermissionService.ClearCurrentChatId()
            isolated.Dispose()
            _runtimeContextLock.Release()
        End Try
    End Function

End Class
