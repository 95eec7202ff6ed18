' Decides whether a Telegram user or a web dashboard user may use the Sila assistant. Failed
' Telegram logins are counted in memory per Telegram user ID: RegisterFailure feeds the lock that
' IsLockedOut reports, and ClearFailures wipes it. Group permission flags are read from
' TblSecurity and passed through SilaLegacyPermissionProjection on a private copy of the row.
' Bindings between a Telegram ID and a user number live in dbo.TblTelegramBotUser;
' TelegramBindingMode decides whether a first login is auto-accepted or held pending until
' SetBindingStatus approves or blocks it. Shared dictionaries are guarded by _syncRoot, except the
' web permission cache, which locks itself.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class SilaTelegramAccessGuard
    Private Sub New()
    End Sub

    ''' <summary>
    ''' With these values, the fifth failure within 30 minutes of the first one locks the user for
    ''' 15 minutes. Group permissions for a chat are rechecked at most once every 5 minutes.
    ''' </summary>
    Private Const MaxFailuresPerWindow As Integer = 5
    Private Const LockMinutes As Integer = 15
    Private Const FailureWindowMinutes As Integer = 30
    Private Const RevalidateMinutes As Integer = 5
    ''' <summary>
    ''' Nothing means the binding table has not been probed yet. Together with
    ''' _bindingTableCheckedAt, this caches the probe result for 10 minutes.
    ''' </summary>
    Private Shared _bindingTableReady As Boolean? = Nothing
    Public Const WebAssistantColumn As String = "BarSilaAi"

    ''' <summary>
    ''' Per Telegram user counter; the failure window starts at the first failure, not at the latest
    ''' one, so the window does not slide.
    ''' </summary>
    Private NotInheritable Class FailureState
        Public Property Failures As Integer
        Public Property WindowStartedAt As Date
        Public Property LockedUntil As Date
    End Class

    ''' <summary>
    ''' All of this state is process memory, so locks and revalidation times are lost on restart and
    ''' are not shared between processes.
    ''' </summary>
    Private Shared ReadOnly _syncRoot As New Object()
    Private Shared ReadOnly _failures As New Dictionary(Of Long, FailureState)()
    Private Shared ReadOnly _lastRevalidation As New Dictionary(Of Long, Date)()
    Private Shared _bindingTableCheckedAt As Date = Date.MinValue
    Private Const PermissionCacheSeconds As Integer = 120
    ''' <summary>
    ''' Keyed by connection string plus user number, so a result for one database is never reused
    ''' for another. The value is a UTC expiry time, not the time of the check.
    ''' </summary>
    Private Shared ReadOnly _permissionOk As New Dictionary(Of String, Date)(StringComparer.Ordinal)

    ''' <summary>
    ''' Only reports a lock and never clears one; an expired LockedUntil simply compares as past.
    ''' The message gives the remaining minutes in Arabic.
    ''' </summary>
    Public Shared Function IsLockedOut(telegramUserId As Long, ByRef message As String) As Boolean
        message = ""
        ' A zero ID is never tracked by RegisterFailure, so it can never be locked.
        If telegramUserId = 0 Then Return False

        SyncLock _syncRoot
            Dim state As FailureState = Nothing
            If Not _failures.TryGetValue(telegramUserId, state) OrElse state Is Nothing Then Return False
            If state.LockedUntil > Date.Now Then
                ' Rounded up, so 30 seconds left reads as 1 minute rather than 0, and 14.2 minutes
                ' reads as 15.
                Dim minutes As Integer = CInt(Math.Ceiling((state.LockedUntil - Date.Now).TotalMinutes))
                message = "تم إيقاف محاولات الدخول مؤقتًا بسبب كلمات مرور خاطئة متكررة. حاول بعد " & minutes.ToString(CultureInfo.InvariantCulture) & " دقيقة."
                Return True
            End If
        End SyncLock
        Return False
    End Function

    Public Shared Sub RegisterFailure(telegramUserId As Long, chatId As Long)
        If telegramUserId = 0 Then Return
        Dim locked As Boolean = False

        SyncLock _syncRoot
            Dim state As FailureState = Nothing
            ' A fresh window starts when there is no state yet or the window's first failure is
            ' more than 30 minutes old. Any earlier count is then discarded.
            If Not _failures.TryGetValue(telegramUserId, state) OrElse state Is Nothing OrElse
               (Date.Now - state.WindowStartedAt).TotalMinutes > FailureWindowMinutes Then
                state = New FailureState() With {
                    .Failures = 0,
                    .WindowStartedAt = Date.Now,
                    .LockedUntil = Date.MinValue
                }
                _failures(telegramUserId) = state
            End If

            ' No lock check happens here, so failures made while locked still count, and a fifth
            ' one pushes LockedUntil further out.
            state.Failures += 1
            ' Example: failures at minutes 0, 5, 10, 20 and 25 reach 5, and the lock runs until
            ' minute 40. Resetting the count and the window gives five fresh attempts once the
            ' lock ends.
            If state.Failures >= MaxFailuresPerWindow Then
                state.LockedUntil = Date.Now.AddMinutes(LockMinutes)
                state.Failures = 0
                state.WindowStartedAt = Date.Now
                locked = True
            End If
        End SyncLock

        ' Logging happens after the SyncLock block, so logger I/O never holds _syncRoot.
        If locked Then
            SilaAiRuntimeLogger.WriteRuntimeEvent("TELEGRAM_LOGIN_LOCKED", "تم قفل محاولات الدخول مؤقتًا.", New Dictionary(Of String, Object) From {
                {"telegram_user_id", telegramUserId},
                {"chat_id", chatId},
                {"lock_minutes", LockMinutes}
            })
        End If
    End Sub

    ''' <summary>
    ''' Removes the whole state, including a lock that is still active.
    ''' </summary>
    Public Shared Sub ClearFailures(telegramUserId As Long)
        If telegramUserId = 0 Then Return
        SyncLock _syncRoot
            _failures.Remove(telegramUserId)
        End SyncLock
    End Sub

    ''' <summary>
    ''' يتحقق أن مجموعة مستخدم سيلا ما تزال تملك صلاحية بوت التلجرام.
    ''' </summary>
    Public Shared Function HasBotPermission(userRow As DataRow, userNo As Integer) As Boolean
        ' When enforcement is off, this returns True whatever the row holds.
        If Not VelratoAiProviderSettings.EnforceBotPermission Then Return True
        If userRow Is Nothing OrElse userRow.Table Is Nothing Then Return False
        ' A schema without the column counts as allowed. HasWebAssistantPermission denies in the
        ' same case.
        If Not userRow.Table.Columns.Contains("BarSilaTelegramBot") Then Return True

        Try
            ' Clone copies only the schema, and ImportRow adds the single row. Apply can therefore
            ' rewrite flags without touching the caller's table.
            Dim clone As DataTable = userRow.Table.Clone()
            clone.ImportRow(userRow)
            Dim row As DataRow = clone.Rows(0)
            ' If the projection fails, the raw stored flag is used as it is.
            Try
                SilaLegacyPermissionProjection.Apply(row, userNo)
            Catch
            End Try
            ' ToInt accepts bit, numeric or text flags; any nonzero value grants access.
            Return ToInt(row("BarSilaTelegramBot")) <> 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' يسمح بإعادة التحقق من صلاحيات المجموعة بعد انتهاء النافذة الزمنية
    ''' حتى يصل إبطال المدير في Telegram بدون إعادة تسجيل الدخول.
    ''' </summary>
    Public Shared Function NeedsRevalidation(chatId As Long) As Boolean
        ' Returns True at most once per 5 minutes per chat and records the time when it does, so
        ' the call itself uses up the window. Example: True at 10:00, False at 10:03, True again
        ' at 10:05.
        SyncLock _syncRoot
            Dim last As Date
            If _lastRevalidation.TryGetValue(chatId, last) Then
                If (Date.Now - last).TotalMinutes < RevalidateMinutes Then Return False
            End If
            _lastRevalidation(chatId) = Date.Now
            Return True
        End SyncLock
    End Function

    ''' <summary>
    ''' Makes the next NeedsRevalidation for this chat return True at once.
    ''' </summary>
    Public Shared Sub ForgetRevalidation(chatId As Long)
        SyncLock _syncRoot
            _lastRevalidation.Remove(chatId)
        End SyncLock
    End Sub

    ''' <summary>
    ''' يتحقق من أن مجموعة المستخدم ما تزال تملك صلاحية بوت التلجرام،
    ''' ومن أن الحساب غير موقوف.
    ''' </summary>
    Public Shared Function StillAllowed(userNo As Integer, telegramUserId As Long) As Boolean
        ' Every exception denies. The binding check still runs when bot-permission enforcement is
        ' off.
        If userNo <= 0 Then Return False
        Try
            If VelratoAiProviderSettings.EnforceBotPermission Then
                ' With LEFT JOIN, a user whose group has no TblSecurity row still returns a row
                ' with null flags, and ToInt turns those into 0, which denies. An unknown user
                ' returns no row.
                Dim t As DataTable = SilaSqlExecutor.ExecuteLookup(
                    "SELECT TOP 1 s.* FROM TblUser u LEFT JOIN TblSecurity s ON s.GroupNo = u.GroupNo WHERE u.UserNo = @user_no",
                    New SqlParameter() {New SqlParameter("@user_no", SqlDbType.Int) With {.Value = userNo}}, Nothing)
                If t.Rows.Count = 0 OrElse Not HasBotPermission(t.Rows(0), userNo) Then Return False
            End If
            If IsBindingBlocked(telegramUserId, userNo) Then Return False
        Catch
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' يتحقق من صلاحية لوحة التحكم (BarSilaAi) على مجموعة المستخدم.
    ''' </summary>
    Public Shared Function HasWebAssistantPermission(userRow As DataRow, userNo As Integer) As Boolean
        If userRow Is Nothing OrElse userRow.Table Is Nothing OrElse Not userRow.Table.Columns.Contains(WebAssistantColumn) Then Return False
        Try
            Dim clone As DataTable = userRow.Table.Clone()
            clone.ImportRow(userRow)
            Dim row As DataRow = clone.Rows(0)
            Try
                SilaLegacyPermissionProjection.Apply(row, userNo)
            Catch
            End Try
            Return ToInt(row(WebAssistantColumn)) <> 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' للوحة التحكم (الويب): صلاحية BarSilaAi على مجموعة المستخدم + تفعيل وصول الويب.
    ''' يُعاد التحقق من صلاحيات المجموعة كل PermissionCacheSeconds ثانية، لذا يصل الإبطال خلال فترة قصيرة.
    ''' التحقق من Telegram وBinding لا يدخل في هذا المسار (تبقى في StillAllowed).
    ''' </summary>
    Public Shared Function StillAllowedForWeb(userNo As Integer) As Boolean
        ' Two checks are made. The group flag is cached for 120 seconds, but only on success. The
        ' sila_web access check runs on every call, so turning off web access takes effect on the
        ' next request.
        If userNo <= 0 Then Return False
        Try
            ' The connection string is part of the key, so switching databases forces a new
            ' lookup.
            Dim key As String = SilaSqlExecutor.GetConnectionString() & "|" & userNo.ToString(CultureInfo.InvariantCulture)
            Dim checkedAt As Date
            Dim freshOk As Boolean
            SyncLock _permissionOk
                ' UTC comparison keeps the expiry unaffected by local clock shifts.
                freshOk = _permissionOk.TryGetValue(key, checkedAt) AndAlso checkedAt > Date.UtcNow
            End SyncLock

            If Not freshOk Then
                ' The inner JOIN means that a user without a security row gets no row and is
                ' denied.
                Dim t As DataTable = SilaSqlExecutor.ExecuteLookup(
                    "SELECT TOP 1 s.* FROM TblUser u JOIN TblSecurity s ON s.GroupNo = u.GroupNo WHERE u.UserNo = @user_no",
                    New SqlParameter() {New SqlParameter("@user_no", SqlDbType.Int) With {.Value = userNo}}, Nothing)
                ' The entry is removed when access is denied, so a revoked permission is queried
                ' again on each call instead of being remembered.
                If t.Rows.Count = 0 OrElse Not HasWebAssistantPermission(t.Rows(0), userNo) Then
                    SyncLock _permissionOk
                        _permissionOk.Remove(key)
                    End SyncLock
                    Return False
                End If

                SyncLock _permissionOk
                    _permissionOk(key) = Date.UtcNow.AddSeconds(PermissionCacheSeconds)
                End SyncLock
            End If

            ' Returns Ok = 0 when either sila_web table is missing. Otherwise Ok = 1 only when the
            ' settings row with Id 1 is enabled and this user's access row has WebEnabled = 1.
            Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
                "IF OBJECT_ID(N'sila_web.UserAccess', N'U') IS NULL OR OBJECT_ID(N'sila_web.Settings', N'U') IS NULL SELECT 0 AS Ok" & ChrW(13) & ChrW(10) &
                "ELSE SELECT CASE WHEN EXISTS (SELECT 1 FROM sila_web.Settings WHERE Id = 1 AND Enabled = 1)" & ChrW(13) & ChrW(10) &
                " AND EXISTS (SELECT 1 FROM sila_web.UserAccess WHERE UserNo = @user_no AND WebEnabled = 1) THEN 1 ELSE 0 END AS Ok",
                New SqlParameter() {New SqlParameter("@user_no", SqlDbType.Int) With {.Value = userNo}}, Nothing)
            Return dt.Rows.Count > 0 AndAlso ToInt(dt.Rows(0)("Ok")) = 1
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' MessageText is the Arabic text shown to the user when Allowed is False. It stays empty when
    ''' access is allowed.
    ''' </summary>
    Public NotInheritable Class BindingDecision
        Public Property Allowed As Boolean
        Public Property MessageText As String
    End Class

    ''' <summary>
    ''' يسجل أو يقرر ربط TelegramUserId بمستخدم سيلا حسب SilaAiProviderSettings.TelegramBindingMode.
    ''' </summary>
    Public Shared Function EvaluateBinding(telegramUserId As Long, chatId As Long, userNo As Integer, displayName As String) As BindingDecision
        ' Starts as allowed. A zero Telegram ID, a non-positive user number or a missing table
        ' returns that result without writing any binding.
        Dim decision As New BindingDecision() With {.Allowed = True, .MessageText = ""}
        If telegramUserId = 0 OrElse userNo <= 0 OrElse Not BindingTableReady() Then Return decision

        Try
            Dim status As String = ReadBindingStatus(telegramUserId, userNo)
            ' Mode 1 means new bindings need approval; every other value auto-accepts them.
            Dim requireApproval As Boolean = (VelratoAiProviderSettings.TelegramBindingMode = 1)

            If String.Equals(status, "blocked", StringComparison.OrdinalIgnoreCase) Then
                decision.Allowed = False
                decision.MessageText = "هذا الحساب في Telegram موقوف عن استخدام بوت سيلا. راجع مدير النظام."
                Return decision
            End If

            ' First sighting of this pair: the row is stored as "pending" in mode 1, where this
            ' first attempt is denied, or as "auto" otherwise, where it is allowed.
            If status = "" Then
                Dim initial As String = If(requireApproval, "pending", "auto")
                InsertBinding(telegramUserId, chatId, userNo, displayName, initial)
                If requireApproval Then
                    decision.Allowed = False
                    decision.MessageText = "تم تسجيل طلب ربط حسابك في Telegram بمستخدم سيلا، ويحتاج اعتماد مدير النظام قبل أول استخدام."
                End If
                Return decision
            End If

            ' The statuses "auto" and "approved" fall through and are allowed. "pending" is also
            ' allowed when the mode is not 1.
            If requireApproval AndAlso String.Equals(status, "pending", StringComparison.OrdinalIgnoreCase) Then
                decision.Allowed = False
                decision.MessageText = "طلب ربط حسابك في Telegram ما زال ينتظر اعتماد مدير النظام."
                Return decision
            End If

            ' Refreshes LastLoginAt and stores the latest chat ID for an accepted binding.
            TouchBinding(telegramUserId, userNo, chatId)
        Catch ex As Exception
            SilaAiRuntimeLogger.WriteRuntimeEvent("TELEGRAM_BINDING_FAILED", "تعذر قراءة أو تسجيل ربط معرّف Telegram.", New Dictionary(Of String, Object) From {
                {"telegram_user_id", telegramUserId},
                {"exception_message", ex.Message}
            })
            ' A database error denies only in approval mode; in any other mode the default allowed
            ' decision is returned.
            If VelratoAiProviderSettings.TelegramBindingMode = 1 Then
                decision.Allowed = False
                decision.MessageText = "تعذر التحقق من ربط حسابك في Telegram. حاول لاحقًا أو راجع مدير النظام."
            End If
        End Try

        Return decision
    End Function

    ''' <summary>
    ''' Returns the number of rows updated, or 0 for a zero ID, a missing table or an unsupported
    ''' status. Every non-deleted row for the Telegram ID changes, whatever its UserNo. SQL errors
    ''' are not caught.
    ''' </summary>
    Public Shared Function SetBindingStatus(telegramUserId As Long, status As String, adminUserNo As Integer) As Integer
        If telegramUserId = 0 OrElse Not BindingTableReady() Then Return 0
        ' Example: " Blocked " becomes "blocked". "pending" and "auto" are rejected, so a binding
        ' cannot be set back to either.
        Dim normalized As String = If(status, "").Trim().ToLowerInvariant()
        If normalized <> "approved" AndAlso normalized <> "blocked" Then Return 0

        Using connection As New SqlConnection(SilaSqlExecutor.GetConnectionString())
            connection.Open()
            Using command As New SqlCommand(
                "UPDATE dbo.TblTelegramBotUser" & ChrW(13) & ChrW(10) &
                "SET Status = @status, ApprovedByUser = @admin, EditUser = @admin, EditDate = CAST(GETDATE() AS date), EditTime = CAST(GETDATE() AS time)" & ChrW(13) & ChrW(10) &
                "WHERE TelegramUserId = @tg AND ISNULL(Del,0) = 0",
                connection)
                command.Parameters.Add("@status", SqlDbType.NVarChar, 20).Value = normalized
                command.Parameters.Add("@admin", SqlDbType.Int).Value = adminUserNo
                command.Parameters.Add("@tg", SqlDbType.BigInt).Value = telegramUserId
                Return command.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' At most 30 rows, most recent login first. The pending filter is a fixed literal, so no
    ''' caller text enters the SQL.
    ''' </summary>
    Public Shared Function ListBindings(Optional onlyPending As Boolean = False) As DataTable
        If Not BindingTableReady() Then Return New DataTable()
        Return SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 30 b.TelegramUserId, b.UserNo, ISNULL(u.UserName, N'') AS UserName, b.Status, b.LastLoginAt" & ChrW(13) & ChrW(10) &
            "FROM dbo.TblTelegramBotUser b" & ChrW(13) & ChrW(10) &
            "LEFT JOIN dbo.TblUser u ON u.UserNo = b.UserNo" & ChrW(13) & ChrW(10) &
            "WHERE ISNULL(b.Del,0) = 0" & If(onlyPending, " AND b.Status = N'pending'", "") & ChrW(13) & ChrW(10) &
            "ORDER BY b.LastLoginAt DESC, b.TelegramBotUserID DESC", New SqlParameter() {}, Nothing)
    End Function

    ''' <summary>
    ''' The probe runs outside the lock, so two threads may both query; the last write wins. A
    ''' failed probe is cached as False for 10 minutes as well.
    ''' </summary>
    Friend Shared Function BindingTableReady() As Boolean
        SyncLock _syncRoot
            If _bindingTableReady.HasValue AndAlso (Date.Now - _bindingTableCheckedAt).TotalMinutes < 10 Then
                Return _bindingTableReady.Value
            End If
        End SyncLock

        Dim ready As Boolean = False
        Try
            Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
                "SELECT CASE WHEN OBJECT_ID(N'dbo.TblTelegramBotUser', N'U') IS NULL THEN 0 ELSE 1 END AS Ready", New SqlParameter() {}, Nothing)
            ready = dt.Rows.Count > 0 AndAlso ToInt(dt.Rows(0)("Ready")) = 1
        Catch
            ready = False
        End Try

        SyncLock _syncRoot
            _bindingTableReady = ready
            _bindingTableCheckedAt = Date.Now
        End SyncLock
        Return ready
    End Function

    ''' <summary>
    ''' Read-only counterpart of EvaluateBinding: it never inserts. In mode 1, a missing or pending
    ''' row blocks. Exceptions reach the caller; StillAllowed catches them and denies.
    ''' </summary>
    Private Shared Function IsBindingBlocked(telegramUserId As Long, userNo As Integer) As Boolean
        If telegramUserId = 0 OrElse Not BindingTableReady() Then Return False
        Dim status As String = ReadBindingStatus(telegramUserId, userNo)
        If String.Equals(status, "blocked", StringComparison.OrdinalIgnoreCase) Then Return True
        If VelratoAiProviderSettings.TelegramBindingMode = 1 Then
            If status = "" OrElse String.Equals(status, "pending", StringComparison.OrdinalIgnoreCase) Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' A blocked row for this Telegram ID under any UserNo sorts first and wins. Example: rows
    ''' (user 7, approved) and (user 9, blocked) make a read for user 7 return "blocked". An empty
    ''' string means no row.
    ''' </summary>
    Private Shared Function ReadBindingStatus(telegramUserId As Long, userNo As Integer) As String
        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 1 Status" & ChrW(13) & ChrW(10) &
            "FROM dbo.TblTelegramBotUser" & ChrW(13) & ChrW(10) &
            "WHERE TelegramUserId = @tg AND ISNULL(Del,0) = 0 AND (UserNo = @user_no OR Status = N'blocked')" & ChrW(13) & ChrW(10) &
            "ORDER BY CASE WHEN Status = N'blocked' THEN 0 ELSE 1 END",
            New SqlParameter() {
                New SqlParameter("@tg", SqlDbType.BigInt) With {.Value = telegramUserId},
                New SqlParameter("@user_no", SqlDbType.Int) With {.Value = userNo}
            }, Nothing)
        If dt.Rows.Count = 0 Then Return ""
        Return Convert.ToString(dt.Rows(0)("Status"), CultureInfo.InvariantCulture).Trim()
    End Function

    Private Shared Sub InsertBinding(telegramUserId As Long, chatId As Long, userNo As Integer, displayName As String, status As String)
        Using connection As New SqlConnection(SilaSqlExecutor.GetConnectionString())
            connection.Open()
            ' IF NOT EXISTS skips the insert when a live row for the same Telegram ID and user
            ' already exists. SaveUser records the user who is logging in.
            Using command As New SqlCommand(
                "IF NOT EXISTS (SELECT 1 FROM dbo.TblTelegramBotUser WHERE TelegramUserId = @tg AND UserNo = @user_no AND ISNULL(Del,0) = 0)" & ChrW(13) & ChrW(10) &
                "INSERT INTO dbo.TblTelegramBotUser (TelegramUserId, ChatId, UserNo, DisplayName, Status, FirstSeenAt, LastLoginAt, SaveUser, SaveDate, SaveTime, Del)" & ChrW(13) & ChrW(10) &
                "VALUES (@tg, @chat, @user_no, @name, @status, GETDATE(), GETDATE(), @user_no, CAST(GETDATE() AS date), CAST(GETDATE() AS time), 0)",
                connection)
                command.Parameters.Add("@tg", SqlDbType.BigInt).Value = telegramUserId
                command.Parameters.Add("@chat", SqlDbType.BigInt).Value = chatId
                command.Parameters.Add("@user_no", SqlDbType.Int).Value = userNo
                ' Truncated to 200 characters to match the parameter size; a Nothing name becomes
                ' empty.
                command.Parameters.Add("@name", SqlDbType.NVarChar, 200).Value = Left(If(displayName, ""), 200)
                command.Parameters.Add("@status", SqlDbType.NVarChar, 20).Value = status
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Only touches the row for this exact pair. A blocked row under another user is left
    ''' unchanged.
    ''' </summary>
    Private Shared Sub TouchBinding(telegramUserId As Long, userNo As Integer, chatId As Long)
        Using connection As New SqlConnection(SilaSqlExecutor.GetConnectionString())
            connection.Open()
            Using command As New SqlCommand(
                "UPDATE dbo.TblTelegramBotUser SET LastLoginAt = GETDATE(), ChatId = @chat" & ChrW(13) & ChrW(10) &
                "WHERE TelegramUserId = @tg AND UserNo = @user_no AND ISNULL(Del,0) = 0",
                connection)
                command.Parameters.Add("@chat", SqlDbType.BigInt).Value = chatId
                command.Parameters.Add("@tg", SqlDbType.BigInt).Value = telegramUserId
                command.Parameters.Add("@user_no", SqlDbType.Int).Value = userNo
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' DBNull and Nothing give 0, and Boolean gives 1 or 0. Other values are parsed with the
    ''' invariant culture and truncated, so "1.9" gives 1 and "abc" gives 0. A value beyond the
    ''' Int32 range makes Convert.ToInt32 throw, and the callers' Try blocks then deny.
    ''' </summary>
    Private Shared Function ToInt(value As Object) As Integer
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        If TypeOf value Is Boolean Then Return If(CBool(value), 1, 0)
        Dim parsed As Decimal
        If Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then
            Return Convert.ToInt32(Math.Truncate(parsed))
        End If
        Return 0
    End Function

End Class
