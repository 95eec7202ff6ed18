' Stores an agent's chat memory in SQL Server: conversations, the messages of each turn (user,
' tool, assistant), and per-user and company preferences, with a small in-process history used
' whenever the tables are not found. A caller first calls LoadForPrompt to build a PromptContext
' from the newest open conversation, then calls SaveTurn, which writes the whole turn in one
' transaction and returns the conversation id to pass in on the next turn. NeedsSummary reads the
' context's message count to decide when SaveSummary should store a new rolling summary and move
' its watermark. Each public database path first checks IsReady; its cached answer and the
' fallback dictionary are shared static state guarded by _syncRoot. Database errors are caught and
' never reach the caller, and only the first one in the process is logged.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Shared-only store: the private constructor blocks instances, and all state lives in the shared
''' fields below.
''' </summary>
Public NotInheritable Class SilaAgentConversationStore

    ' Number of raw messages replayed into the prompt when a conversation resumes.
    Public Const PromptHistoryMessages As Integer = 12

    ' A conversation idle for longer restarts; the rolling summary carries its gist.
    Private Const IdleCloseHours As Integer = 12

    ' Fold older turns into the rolling summary once this many messages pile up
    ' since the last summary.
    Private Const SummaryEveryMessages As Integer = 20

    ' Number of recent user turns scanned for resolved entities and picked choices.
    Private Const EntityMemoryTurns As Integer = 6

    ' Durable memory that belongs to the company rather than a person: the
    ' agent's communication style, stored as preference rows owned by user 0.
    Public Const CompanyPreferenceUserNo As Integer = 0

    ' Durable agent memory. The table existing is the only runtime signal —
    ' provisioning it is a schema deployment, never a code-time action. When it is
    ' absent the agent degrades to the in-process fallback, which is bounded and
    ' resets on restart.
    Private Shared _ready As Boolean?
    ''' <summary>
    ''' Set by the first failure; after that LogFailureOnce drops every later failure for the life
    ''' of the process.
    ''' </summary>
    Private Shared _failureLogged As Boolean
    ''' <summary>
    ''' Guards the readiness cache (_ready, _readyCheckedAt, _readyConnection) and the _fallback
    ''' dictionary.
    ''' </summary>
    Private Shared ReadOnly _syncRoot As New Object()

    ' Readiness is re-checked cheaply (connection-string equality + 10-minute TTL)
    ' every turn, not latched process-wide: the table can be deployed after startup,
    ' so a negative answer must not stand forever, and a different connection
    ' string must not reuse another database's answer.
    Private Shared _readyCheckedAt As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Empty until the first check; compared ordinally with the current connection string, so any
    ''' textual difference forces a new check.
    ''' </summary>
    Private Shared _readyConnection As String = ""

    ''' <summary>
    ''' Fallback history keyed by chat id. RememberFallback caps each list at PromptHistoryMessages,
    ''' and only CloseConversation and ForgetUser remove entries.
    ''' </summary>
    Private Shared ReadOnly _fallback As New Dictionary(Of Long, List(Of VelratoAiChatMessage))

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the cached answer when it was computed for the same connection string less than 10
    ''' minutes ago; otherwise it checks that all three memory tables exist. The query runs outside
    ''' the lock, so concurrent callers may each re-query, and the last one to finish sets the
    ''' cache.
    ''' </summary>
    Public Shared Function IsReady() As Boolean
        Dim connectionString As String = SilaSqlExecutor.GetConnectionString()
        SyncLock _syncRoot
            If _ready.HasValue AndAlso String.Equals(_readyConnection, connectionString, StringComparison.Ordinal) Then
                ' Uses local time. Example: checked at 09:00, a call at 09:09 returns the cached
                ' value and a call at 09:11 queries again.
                If (DateTime.Now - _readyCheckedAt).TotalMinutes < 10 Then
                    Return _ready.Value
                End If
            End If
        End SyncLock

        Dim ok As Boolean = False
        Try
            ' The CASE yields 1 only when all three tables exist; if any one is missing it yields
            ' 0.
            Dim source As DataTable = SilaSqlExecutor.ExecuteLookup(
                "SELECT CASE WHEN OBJECT_ID(N'dbo.TblTelegramConversation',N'U') IS NULL OR " &
                "OBJECT_ID(N'dbo.TblTelegramMessage',N'U') IS NULL OR " &
                "OBJECT_ID(N'dbo.TblTelegramUserPreference',N'U') IS NULL THEN 0 ELSE 1 END AS Ready",
                New SqlParameter() {}, Nothing)
            ' An empty result counts as not ready, the same as a 0.
            ok = source.Rows.Count > 0 AndAlso Convert.ToInt32(source.Rows(0)(0), CultureInfo.InvariantCulture) = 1
        Catch
            ' Any error, such as a failed connection or a timeout, counts as not ready and is
            ' cached like a real negative, so the database is not asked again for 10 minutes.
            ok = False
        End Try

        ' Result, time and connection string are stored together, so the next call's equality
        ' check compares against the database that produced this answer.
        SyncLock _syncRoot
            _ready = ok
            _readyCheckedAt = DateTime.Now
            _readyConnection = connectionString
        End SyncLock
        Return ok
    End Function

    ''' <summary>
    ''' Builds the prompt memory for one chat. Database errors are caught, and the context is
    ''' returned holding whatever had been filled before the failure, so callers can get a partial
    ''' context but never an exception from the queries.
    ''' </summary>
    Public Shared Function LoadForPrompt(chatId As Long, session As SilaTelegramAuthSession) As PromptContext
        Dim context As New PromptContext()
        ' When the tables are absent, the fallback messages are copied into the context's own list
        ' under the lock, so the caller never holds the shared list itself.
        If Not IsReady() Then
            SyncLock _syncRoot
                Dim inMemory As List(Of VelratoAiChatMessage) = Nothing
                If _fallback.TryGetValue(chatId, inMemory) AndAlso inMemory IsNot Nothing Then
                    context.Messages.AddRange(inMemory)
                End If
            End SyncLock
            Return context
        End If

        Try
            ' The newest open conversation carries on across restarts and channels;
            ' ChatId is unique per channel (offset bases), so this is also per-channel.
            Dim source As DataTable = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 1 ConversationID, ISNULL(RollingSummary,N'') AS RollingSummary, " &
                "ISNULL(SummaryUpToMessageID,0) AS SummaryUpTo, LastMessageAt" & vbCrLf &
                "FROM dbo.TblTelegramConversation" & vbCrLf &
                "WHERE ChatId = @chat AND UserNo = @user AND Status = N'open' AND ISNULL(Del,0) = 0" & vbCrLf &
                "ORDER BY ConversationID DESC",
                New SqlParameter() {
                    New SqlParameter("@chat", SqlDbType.BigInt) With {.Value = chatId},
                    New SqlParameter("@user", SqlDbType.Int) With {.Value = If(session Is Nothing, 0, session.UserNo)}
                }, Nothing)

            ' When no open row exists, ConversationId stays 0, which SaveTurn treats as a request
            ' to create a new conversation.
            If source.Rows.Count > 0 Then
                ' A NULL LastMessageAt maps to MinValue, which skips the idle check below.
                Dim lastMessageAt As DateTime = If(source.Rows(0)("LastMessageAt") Is DBNull.Value, DateTime.MinValue,
                    Convert.ToDateTime(source.Rows(0)("LastMessageAt"), CultureInfo.InvariantCulture))
                ' Example: a last message 13 hours ago is over 12, so the conversation is closed
                ' and the context starts empty with ConversationId 0; preferences still load
                ' below. Exactly 12.0 hours does not close it.
                If lastMessageAt > DateTime.MinValue AndAlso (DateTime.Now - lastMessageAt).TotalHours > IdleCloseHours Then
                    ' CloseConversation also drops this chat's fallback history, and it closes
                    ' every open row for the chat and user, not only this one.
                    CloseConversation(chatId, If(session Is Nothing, 0, session.UserNo))
                Else
                    context.ConversationId = Convert.ToInt64(source.Rows(0)("ConversationID"), CultureInfo.InvariantCulture)
                    context.Summary = Convert.ToString(source.Rows(0)("RollingSummary"), CultureInfo.InvariantCulture)
                    Dim summaryUpTo As Long = Convert.ToInt64(source.Rows(0)("SummaryUpTo"), CultureInfo.InvariantCulture)

                    ' Fetches the newest 12 user and assistant rows in descending order; tool rows
                    ' are left out of the replayed history.
                    Dim messages As DataTable = SilaSqlExecutor.ExecuteLookup(
                        "SELECT TOP (@n) MessageID, Role, ISNULL(Content,N'') AS Content" & vbCrLf &
                        "FROM dbo.TblTelegramMessage" & vbCrLf &
                        "WHERE ConversationID = @conv AND ISNULL(Del,0) = 0 AND Role IN (N'user', N'assistant')" & vbCrLf &
                        "ORDER BY MessageID DESC",
                        New SqlParameter() {
                            New SqlParameter("@n", SqlDbType.Int) With {.Value = PromptHistoryMessages},
                            New SqlParameter("@conv", SqlDbType.BigInt) With {.Value = context.ConversationId}
                        }, Nothing)
                    ' Walks backwards so the messages reach the prompt oldest first.
                    For row As Integer = messages.Rows.Count - 1 To 0 Step -1
                        Dim role As String = Convert.ToString(messages.Rows(row)("Role"), CultureInfo.InvariantCulture)
                        Dim text As String = Convert.ToString(messages.Rows(row)("Content"), CultureInfo.InvariantCulture)
                        ' The query admits only the two roles, so anything other than "user" here
                        ' is an assistant reply.
                        If role = "user" Then
                            context.Messages.Add(VelratoAiChatMessage.FromUser(text))
                        Else
                            ' Cap the replayed assistant replies so resumed history
                            ' leaves room in the prompt for the new question.
                            context.Messages.Add(VelratoAiChatMessage.FromAssistant(SilaAgentText.Truncate(text, 1500)))
                        End If
                    Next

                    ' Counts user and assistant messages past the summary watermark; with a
                    ' watermark of 0 it counts every such message. NeedsSummary compares this
                    ' count with SummaryEveryMessages.
                    Dim pending As DataTable = SilaSqlExecutor.ExecuteLookup(
                        "SELECT COUNT(*) AS N FROM dbo.TblTelegramMessage " &
                        "WHERE ConversationID = @conv AND MessageID > @upto AND Role IN (N'user', N'assistant') AND ISNULL(Del,0) = 0",
                        New SqlParameter() {
                            New SqlParameter("@conv", SqlDbType.BigInt) With {.Value = context.ConversationId},
                            New SqlParameter("@upto", SqlDbType.BigInt) With {.Value = summaryUpTo}
                        }, Nothing)
                    ' COUNT(*) always returns exactly one row, so indexing row 0 is sound.
                    context.MessagesSinceSummary = Convert.ToInt32(pending.Rows(0)(0), CultureInfo.InvariantCulture)

                    ' Working memory survives compaction: on web turns the tool results
                    ' of the newest turns are re-loaded verbatim, and the entities of the
                    ' recent turns are re-parsed, since the prose summary drops them.
                    If SilaAssistantGateway.IsWebTurn Then
                        ' Takes tool rows whose RequestId matches one of the three newest user
                        ' turns, keeps the 12 newest that have content, and then re-sorts them
                        ' oldest first. Example: three turns with 5 tool calls each give 15 rows,
                        ' and the 3 oldest are dropped.
                        Dim evidence As DataTable = SilaSqlExecutor.ExecuteLookup(
                            "SELECT e.Content FROM (SELECT TOP 12 m.MessageID, m.Content FROM dbo.TblTelegramMessage m" & vbCrLf &
                            "WHERE m.ConversationID = @conv AND ISNULL(m.Del,0) = 0 AND m.Role = N'tool' AND ISNULL(m.Content,N'') <> N''" & vbCrLf &
                            "  AND m.RequestId IN (SELECT TOP 3 u.RequestId FROM dbo.TblTelegramMessage u WHERE u.ConversationID = @conv AND u.Role = N'user' AND ISNULL(u.Del,0) = 0 ORDER BY u.MessageID DESC)" & vbCrLf &
                            "ORDER BY m.MessageID DESC) e" & vbCrLf &
                            "ORDER BY e.MessageID",
                            New SqlParameter() {
                                New SqlParameter("@conv", SqlDbType.BigInt) With {.Value = context.ConversationId}
                            }, Nothing)
                        For Each row As DataRow In evidence.Rows
                            context.ToolFacts.Add(Convert.ToString(row("Content"), CultureInfo.InvariantCulture))
                        Next

                        ' Chronological scan of the last few turns: tool rows carry entity
                        ' tokens, user rows may carry a picked choice label.
                        Dim entities As DataTable = SilaSqlExecutor.ExecuteLookup(
                            "SELECT e.Role, e.Content FROM (SELECT TOP 80 m.MessageID, m.Role, m.Content FROM dbo.TblTelegramMessage m" & vbCrLf &
                            "WHERE m.ConversationID = @conv AND ISNULL(m.Del,0) = 0 AND m.Role IN (N'user', N'tool') AND ISNULL(m.Content,N'') <> N''" & vbCrLf &
                            "  AND m.RequestId IN (SELECT TOP (@turns) u.RequestId FROM dbo.TblTelegramMessage u WHERE u.ConversationID = @conv AND u.Role = N'user' AND ISNULL(u.Del,0) = 0 ORDER BY u.MessageID DESC)" & vbCrLf &
                            "ORDER BY m.MessageID DESC) e" & vbCrLf &
                            "ORDER BY e.MessageID",
                            New SqlParameter() {
                                New SqlParameter("@conv", SqlDbType.BigInt) With {.Value = context.ConversationId},
                                New SqlParameter("@turns", SqlDbType.Int) With {.Value = EntityMemoryTurns}
                            }, Nothing)
                        Dim entityList As New List(Of SilaAgentCommitments.Entity)()
                        ' Rows arrive in chronological order, so entities are added in the order
                        ' they appeared, and MergeEntities receives them that way.
                        For Each row As DataRow In entities.Rows
                            Dim content As String = Convert.ToString(row("Content"), CultureInfo.InvariantCulture)
                            ' Tool rows are parsed for entity tokens. A user row counts only when
                            ' EntityFromChoiceLabel recognises it as a picked choice; otherwise it
                            ' returns Nothing and is skipped.
                            If Convert.ToString(row("Role"), CultureInfo.InvariantCulture) = "tool" Then
                                entityList.AddRange(SilaAgentCommitments.ParseEntityTokens(content))
                            Else
                                Dim picked As SilaAgentCommitments.Entity = SilaAgentCommitments.EntityFromChoiceLabel(content)
                                If picked IsNot Nothing Then entityList.Add(picked)
                            End If
                        Next
                        ' Replaces the empty default list created by the PromptContext
                        ' constructor.
                        context.ResolvedEntities = SilaAgentCommitments.MergeEntities(entityList)
                    End If
                End If
            End If

            ' Preferences load whenever there is a session, even when no open conversation was
            ' found or it was just closed for being idle.
            If session IsNot Nothing Then
                ' Per-user memory is private; the company memory below is deliberately not.
                Dim preferences As DataTable = SilaSqlExecutor.ExecuteLookup(
                    "SELECT TOP 20 PrefKey, PrefValue FROM dbo.TblTelegramUserPreference " &
                    "WHERE UserNo = @user AND ISNULL(Del,0) = 0 ORDER BY PrefKey",
                    New SqlParameter() {
                        New SqlParameter("@user", SqlDbType.Int) With {.Value = session.UserNo}
                    }, Nothing)
                ' The dictionary ignores case, so keys that differ only in case collapse into one
                ' entry; the last one in PrefKey order wins.
                For Each row As DataRow In preferences.Rows
                    context.Preferences(Convert.ToString(row("PrefKey"), CultureInfo.InvariantCulture)) =
                        Convert.ToString(row("PrefValue"), CultureInfo.InvariantCulture)
                Next
                ' The [_] in the LIKE pattern matches a literal underscore, so only keys that
                ' begin with "style_" under user 0 are read, at most 12 of them.
                If SilaAssistantGateway.IsWebTurn Then
                    ' Company-wide durable style: the agent's tone/format, owned by user 0.
                    Dim company As DataTable = SilaSqlExecutor.ExecuteLookup(
                        "SELECT TOP 12 PrefKey, PrefValue FROM dbo.TblTelegramUserPreference " &
                        "WHERE UserNo = 0 AND PrefKey LIKE N'style[_]%' AND ISNULL(Del,0) = 0 ORDER BY PrefKey",
                        New SqlParameter() {}, Nothing)
                    For Each row As DataRow In company.Rows
                        context.CompanyPreferences(Convert.ToString(row("PrefKey"), CultureInfo.InvariantCulture)) =
                            Convert.ToString(row("PrefValue"), CultureInfo.InvariantCulture)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Logs only if no earlier failure has been logged in this process.
            LogFailureOnce("load", ex)
        End Try
        Return context
    End Function

    ''' <summary>
    ''' Overload without tool results: every tool row is stored with empty content, which the
    ''' evidence query in LoadForPrompt then skips.
    ''' </summary>
    Public Shared Function SaveTurn(chatId As Long, session As SilaTelegramAuthSession, conversationId As Long,
                                    userText As String, toolTrace As IList(Of SilaAiToolCall),
                                    assistantText As String, requestId As String,
                                    inputTokens As Long, outputTokens As Long, costUsd As Decimal,
                                    latencyMs As Long, classification As String) As Long
        Return SaveTurn(chatId, session, conversationId, userText, toolTrace, assistantText,
                        requestId, inputTokens, outputTokens, costUsd, latencyMs, classification, Nothing)
    End Function

    ' Persists one turn and returns the conversation id (reusing the open one or
    ' creating it). Best effort: any failure leaves the in-process fallback in place
    ' and returns the previous conversation id unchanged.
    Public Shared Function SaveTurn(chatId As Long, session As SilaTelegramAuthSession, conversationId As Long,
                                    userText As String, toolTrace As IList(Of SilaAiToolCall),
                                    assistantText As String, requestId As String,
                                    inputTokens As Long, outputTokens As Long, costUsd As Decimal,
                                    latencyMs As Long, classification As String,
                                    toolResults As IList(Of String)) As Long
        ' The fallback is updated before the readiness check, on every call. Its history is read
        ' only while IsReady is false.
        RememberFallback(chatId, userText, assistantText)
        ' Without a session nothing is written, and the caller's id comes back unchanged.
        If Not IsReady() OrElse session Is Nothing Then Return conversationId

        Try
            Using connection As New SqlConnection(SilaSqlExecutor.GetConnectionString())
                connection.Open()
                Using transaction As SqlTransaction = connection.BeginTransaction()
                    Dim activeConversationId As Long = conversationId
                    ' An id of zero or less means there is no open conversation, so one is created
                    ' inside the same transaction as the messages.
                    If activeConversationId <= 0 Then
                        Using command As New SqlCommand(
                            "INSERT INTO dbo.TblTelegramConversation (ChatId, TelegramUserId, UserNo, StartedAt, LastMessageAt, Status, RollingSummary, SummaryUpToMessageID, TurnCount, SaveUser, SaveDate, SaveTime, Del)" & vbCrLf &
                            "OUTPUT INSERTED.ConversationID INTO @ids" & vbCrLf &
                            "VALUES (@chat, @tg, @user, GETDATE(), GETDATE(), N'open', N'', 0, 0, @user, CAST(GETDATE() AS date), CAST(GETDATE() AS time), 0)",
                            connection, transaction)
                            ' Prepends a table-variable declaration and appends a SELECT, so
                            ' ExecuteScalar returns the new ConversationID. Using OUTPUT INTO a
                            ' table variable instead of a bare OUTPUT clause keeps the insert
                            ' valid if the table has triggers.
                            command.CommandText = "DECLARE @ids TABLE(ID bigint); " & command.CommandText & "; SELECT TOP 1 ID FROM @ids;"
                            command.Parameters.Add("@chat", SqlDbType.BigInt).Value = chatId
                            command.Parameters.Add("@tg", SqlDbType.BigInt).Value = session.TelegramUserId
                            command.Parameters.Add("@user", SqlDbType.Int).Value = session.UserNo
                            activeConversationId = Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
                        End Using
                    End If

                    ' Rows are inserted in the order user, tools, assistant, so their rising
                    ' MessageIDs give the chronology LoadForPrompt sorts by. The shared requestId
                    ' links the tool rows to this user turn for the evidence and entity queries.
                    InsertMessage(connection, transaction, activeConversationId, session.UserNo, "user", userText, "", "", requestId, 0, 0, 0D, 0, "")
                    If toolTrace IsNot Nothing Then
                        Dim toolIndex As Integer = 0
                        For Each toolCall As SilaAiToolCall In toolTrace
                            Dim summarizedResult As String = ""
                            ' Results are paired with tool calls by position. A missing, shorter
                            ' or null entry yields empty content; otherwise the content is cut to
                            ' 600 characters.
                            If toolResults IsNot Nothing AndAlso toolIndex < toolResults.Count Then
                                summarizedResult = SilaAgentText.Truncate(If(toolResults(toolIndex), ""), 600)
                            End If
                            InsertMessage(connection, transaction, activeConversationId, session.UserNo, "tool",
                                          summarizedResult, toolCall.Name, toolCall.ArgumentsJson, requestId, 0, 0, 0D, 0, "")
                            toolIndex += 1
                        Next
                    End If
                    ' Only the assistant row carries tokens, cost, latency and classification; the
                    ' user and tool rows store zeros and empty strings.
                    InsertMessage(connection, transaction, activeConversationId, session.UserNo, "assistant", assistantText, "", "", requestId, inputTokens, outputTokens, costUsd, latencyMs, classification)

                    ' Refreshes LastMessageAt, which LoadForPrompt's idle check reads, and adds
                    ' one to TurnCount for each saved turn.
                    Using command As New SqlCommand(
                        "UPDATE dbo.TblTelegramConversation SET LastMessageAt = GETDATE(), TurnCount = ISNULL(TurnCount,0) + 1," & vbCrLf &
                        "EditUser = @user, EditDate = CAST(GETDATE() AS date), EditTime = CAST(GETDATE() AS time) WHERE ConversationID = @conv",
                        connection, transaction)
                        command.Parameters.Add("@user", SqlDbType.Int).Value = session.UserNo
                        command.Parameters.Add("@conv", SqlDbType.BigInt).Value = activeConversationId
                        command.ExecuteNonQuery()
                    End Using

                    ' If anything above throws, the transaction is disposed without a commit and
                    ' rolls back, so a turn is never stored half-written.
                    transaction.Commit()
                    Return activeConversationId
                End Using
            End Using
        Catch ex As Exception
            LogFailureOnce("save", ex)
            ' Returns the caller's id, which may be 0; the next call will then try again to create
            ' the conversation.
            Return conversationId
        End Try
    End Function

    ''' <summary>
    ''' Example: 19 messages since the summary gives False and 20 gives True. A context with no
    ''' conversation (id 0) or a Nothing context always gives False.
    ''' </summary>
    Public Shared Function NeedsSummary(context As PromptContext) As Boolean
        Return context IsNot Nothing AndAlso context.ConversationId > 0 AndAlso
               context.MessagesSinceSummary >= SummaryEveryMessages
    End Function

    ''' <summary>
    ''' Stores the summary, cut to 1500 characters. It sets the watermark to the highest MessageID
    ''' of any role at the moment the update runs, so later counts include only rows saved after it.
    ''' </summary>
    Public Shared Sub SaveSummary(conversationId As Long, summary As String)
        If conversationId <= 0 OrElse Not IsReady() Then Return
        Try
            Using connection As New SqlConnection(SilaSqlExecutor.GetConnectionString())
                connection.Open()
                Using command As New SqlCommand(
                    "UPDATE dbo.TblTelegramConversation" & vbCrLf &
                    "SET RollingSummary = @summary," & vbCrLf &
                    "    SummaryUpToMessageID = ISNULL((SELECT MAX(MessageID) FROM dbo.TblTelegramMessage WHERE ConversationID = @conv), 0)" & vbCrLf &
                    "WHERE ConversationID = @conv", connection)
                    command.Parameters.Add("@summary", SqlDbType.NVarChar, -1).Value = SilaAgentText.Truncate(If(summary, ""), 1500)
                    command.Parameters.Add("@conv", SqlDbType.BigInt).Value = conversationId
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            LogFailureOnce("summary", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the fallback even when the database is not ready, then marks every open conversation
    ''' for this chat and user as closed.
    ''' </summary>
    Public Shared Sub CloseConversation(chatId As Long, userNo As Integer)
        SyncLock _syncRoot
            _fallback.Remove(chatId)
        End SyncLock
        If Not IsReady() Then Return
        Try
            Using connection As New SqlConnection(SilaSqlExecutor.GetConnectionString())
                connection.Open()
                Using command As New SqlCommand(
                    "UPDATE dbo.TblTelegramConversation SET Status = N'closed', EditUser = @user, EditDate = CAST(GETDATE() AS date), EditTime = CAST(GETDATE() AS time)" & vbCrLf &
                    "WHERE ChatId = @chat AND UserNo = @user AND Status = N'open' AND ISNULL(Del,0) = 0", connection)
                    command.Parameters.Add("@chat", SqlDbType.BigInt).Value = chatId
                    command.Parameters.Add("@user", SqlDbType.Int).Value = userNo
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            LogFailureOnce("close", ex)
        End Try
    End Sub

    ''' <summary>
    ''' One batch with no explicit transaction: it soft-deletes this chat's messages and
    ''' conversations for the user, then every live preference of the user across all chats. For any
    ''' positive userNo, the company rows under user 0 are left alone.
    ''' </summary>
    Public Shared Sub ForgetUser(chatId As Long, userNo As Integer)
        SyncLock _syncRoot
            _fallback.Remove(chatId)
        End SyncLock
        If Not IsReady() Then Return
        Try
            Using connection As New SqlConnection(SilaSqlExecutor.GetConnectionString())
                connection.Open()
                Using command As New SqlCommand(
                    "UPDATE m SET Del = 1, DeleteUser = @user, DeleteDate = CAST(GETDATE() AS date), DeleteTime = CAST(GETDATE() AS time)" & vbCrLf &
                    "FROM dbo.TblTelegramMessage m JOIN dbo.TblTelegramConversation c ON c.ConversationID = m.ConversationID" & vbCrLf &
                    "WHERE c.ChatId = @chat AND c.UserNo = @user AND ISNULL(m.Del,0) = 0;" & vbCrLf &
                    "UPDATE dbo.TblTelegramConversation SET Del = 1, Status = N'closed', DeleteUser = @user, DeleteDate = CAST(GETDATE() AS date), DeleteTime = CAST(GETDATE() AS time)" & vbCrLf &
                    "WHERE ChatId = @chat AND UserNo = @user AND ISNULL(Del,0) = 0;" & vbCrLf &
                    "UPDATE dbo.TblTelegramUserPreference SET Del = 1, DeleteUser = @user, DeleteDate = CAST(GETDATE() AS date), DeleteTime = CAST(GETDATE() AS time)" & vbCrLf &
                    "WHERE UserNo = @user AND ISNULL(Del,0) = 0;", connection)
                    command.Parameters.Add("@chat", SqlDbType.BigInt).Value = chatId
                    command.Parameters.Add("@user", SqlDbType.Int).Value = userNo
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            LogFailureOnce("forget", ex)
        End Try
    End Sub

    ' Durable private memory: keyed per user, stamped with the actor who wrote it.
    Public Shared Function SavePreference(userNo As Integer, key As String, value As String) As Boolean
        ' The key is trimmed and then cut to 80 characters, matching the @key size; for example "
        ' tone  " becomes "tone". A Nothing key becomes "" and is rejected.
        Dim cleanKey As String = Left(If(key, "").Trim(), 80)
        ' Rejects userNo 0, so this path can never write a company row.
        If userNo <= 0 OrElse cleanKey = "" OrElse Not IsReady() Then Return False
        Return WritePreference(userNo, userNo, cleanKey, value)
    End Function

    ' Durable company memory: an admin saving the agent's communication style shapes
    ' every employee's answers, so the memory lives under UserNo 0 and records the
    ' admin as the actor.
    Public Shared Function SaveCompanyPreference(actorUserNo As Integer, key As String, value As String) As Boolean
        Dim cleanKey As String = Left(If(key, "").Trim(), 80)
        If actorUserNo <= 0 OrElse cleanKey = "" OrElse Not IsReady() Then Return False
        ' The owner is fixed at 0, and the admin is recorded only as the actor in the audit
        ' columns.
        Return WritePreference(0, actorUserNo, cleanKey, value)
    End Function

    ''' <summary>
    ''' An owner of 0 is allowed, so this also removes company rows. It returns True even when no
    ''' live row matched the key.
    ''' </summary>
    Public Shared Function RemovePreference(ownerUserNo As Integer, actorUserNo As Integer, key As String) As Boolean
        Dim cleanKey As String = Left(If(key, "").Trim(), 80)
        If ownerUserNo < 0 OrElse actorUserNo <= 0 OrElse cleanKey = "" OrElse Not IsReady() Then Return False
        Try
            Using connection As New SqlConnection(SilaSqlExecutor.GetConnectionString())
                connection.Open()
                Using command As New SqlCommand(
                    "UPDATE dbo.TblTelegramUserPreference SET Del = 1, DeleteUser = @actor, DeleteDate = CAST(GETDATE() AS date), DeleteTime = CAST(GETDATE() AS time)" & vbCrLf &
                    "WHERE UserNo = @user AND PrefKey = @key AND ISNULL(Del,0) = 0", connection)
                    command.Parameters.Add("@user", SqlDbType.Int).Value = ownerUserNo
                    command.Parameters.Add("@actor", SqlDbType.BigInt).Value = actorUserNo
                    command.Parameters.Add("@key", SqlDbType.NVarChar, 80).Value = cleanKey
                    command.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            LogFailureOnce("preference", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Updates the live row for owner and key, or inserts a new one. Soft-deleted rows are ignored,
    ''' so saving a key again after removing it inserts a fresh row. The value is cut to 400
    ''' characters to match the parameter size.
    ''' </summary>
    Private Shared Function WritePreference(ownerUserNo As Integer, actorUserNo As Integer, cleanKey As String, value As String) As Boolean
        Dim ownerParam As Integer = ownerUserNo
        Try
            Using connection As New SqlConnection(SilaSqlExecutor.GetConnectionString())
                connection.Open()
                Using command As New SqlCommand(
                    "IF EXISTS (SELECT 1 FROM dbo.TblTelegramUserPreference WHERE UserNo = @user AND PrefKey = @key AND ISNULL(Del,0) = 0)" & vbCrLf &
                    "    UPDATE dbo.TblTelegramUserPreference SET PrefValue = @value, EditUser = @actor, EditDate = CAST(GETDATE() AS date), EditTime = CAST(GETDATE() AS time)" & vbCrLf &
                    "    WHERE UserNo = @user AND PrefKey = @key AND ISNULL(Del,0) = 0" & vbCrLf &
                    "ELSE" & vbCrLf &
                    "    INSERT INTO dbo.TblTelegramUserPreference (UserNo, PrefKey, PrefValue, SaveUser, SaveDate, SaveTime, Del)" & vbCrLf &
                    "    VALUES (@user, @key, @value, @actor, CAST(GETDATE() AS date), CAST(GETDATE() AS time), 0)", connection)
                    command.Parameters.Add("@user", SqlDbType.Int).Value = ownerParam
                    command.Parameters.Add("@actor", SqlDbType.BigInt).Value = actorUserNo
                    command.Parameters.Add("@key", SqlDbType.NVarChar, 80).Value = cleanKey
                    command.Parameters.Add("@value", SqlDbType.NVarChar, 400).Value = Left(If(value, ""), 400)
                    command.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            LogFailureOnce("preference", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the caller's connection and transaction and catches nothing, so any error goes up to
    ''' SaveTurn, which rolls the whole turn back.
    ''' </summary>
    Private Shared Sub InsertMessage(connection As SqlConnection, transaction As SqlTransaction, conversationId As Long,
                                     userNo As Integer, role As String, content As String, toolName As String,
                                     toolArgs As String, requestId As String, inputTokens As Long,
                                     outputTokens As Long, costUsd As Decimal, latencyMs As Long,
                                     classification As String)
        Using command As New SqlCommand(
            "INSERT INTO dbo.TblTelegramMessage (ConversationID, Role, Content, ToolName, ToolArgsJson, RequestId, InputTokens, OutputTokens, CostUsd, LatencyMs, ResultClassification, SaveUser, SaveDate, SaveTime, Del)" & vbCrLf &
            "VALUES (@conv, @role, @content, @tool, @args, @req, @in, @out, @cost, @lat, @cls, @user, CAST(GETDATE() AS date), CAST(GETDATE() AS time), 0)",
            connection, transaction)
            command.Parameters.Add("@conv", SqlDbType.BigInt).Value = conversationId
            command.Parameters.Add("@role", SqlDbType.NVarChar, 20).Value = role
            ' Content is nvarchar(max) and is stored without a limit; only tool results are cut,
            ' by SaveTurn, before they get here.
            command.Parameters.Add("@content", SqlDbType.NVarChar, -1).Value = If(content, "")
            command.Parameters.Add("@tool", SqlDbType.NVarChar, 120).Value = Left(If(toolName, ""), 120)
            ' Tool arguments are bounded to 8000 characters.
            command.Parameters.Add("@args", SqlDbType.NVarChar, -1).Value = SilaAgentText.Truncate(If(toolArgs, ""), 8000)
            command.Parameters.Add("@req", SqlDbType.NVarChar, 64).Value = Left(If(requestId, ""), 64)
            command.Parameters.Add("@in", SqlDbType.BigInt).Value = inputTokens
            command.Parameters.Add("@out", SqlDbType.BigInt).Value = outputTokens
            ' Precision 18 with scale 8 keeps fractional-cent costs such as 0.00012345.
            With command.Parameters.Add("@cost", SqlDbType.Decimal)
                .Precision = 18 : .Scale = 8 : .Value = costUsd
            End With
            ' Clamps latency into the int range, so -5 becomes 0 and 3,000,000,000 becomes
            ' 2147483647.
            command.Parameters.Add("@lat", SqlDbType.Int).Value = CInt(Math.Min(2147483647L, Math.Max(0L, latencyMs)))
            command.Parameters.Add("@cls", SqlDbType.NVarChar, 80).Value = Left(If(classification, ""), 80)
            command.Parameters.Add("@user", SqlDbType.Int).Value = userNo
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Appends the user and assistant pair, then drops the oldest entries down to 12, which keeps
    ''' the last six exchanges. Example: a seventh pair makes 14 entries, and the two oldest are
    ''' removed.
    ''' </summary>
    Private Shared Sub RememberFallback(chatId As Long, userText As String, assistantText As String)
        SyncLock _syncRoot
            Dim history As List(Of VelratoAiChatMessage) = Nothing
            If Not _fallback.TryGetValue(chatId, history) OrElse history Is Nothing Then
                history = New List(Of VelratoAiChatMessage)
                _fallback(chatId) = history
            End If
            history.Add(VelratoAiChatMessage.FromUser(userText))
            history.Add(VelratoAiChatMessage.FromAssistant(SilaAgentText.Truncate(assistantText, 1500)))
            While history.Count > PromptHistoryMessages
                history.RemoveAt(0)
            End While
        End SyncLock
    End Sub

    ''' <summary>
    ''' Logs only the first failure in the process, tagged with its stage and the exception message
    ''' under a fixed event name; every later failure is silent.
    ''' </summary>
    Private Shared Sub LogFailureOnce(stage As String, ex As Exception)
        If _failureLogged Then Return
        _failureLogged = True
        SilaAiRuntimeLogger.WriteRuntimeEvent("AGENT_MEMORY_FAILED", "تعذرت قراءة أو كتابة ذاكرة الوكيل؛ يستمر بذاكرة مؤقتة.", New Dictionary(Of String, Object) From {
            {"stage", stage},
            {"exception_message", If(ex Is Nothing, "", ex.Message)}
        })
    End Sub

    ''' <summary>
    ''' Every collection is created in the constructor, so callers can read them without null
    ''' checks. Both dictionaries compare keys ignoring case.
    ''' </summary>
    Public NotInheritable Class PromptContext

        Public Sub New()
            Summary = ""
            Messages = New List(Of VelratoAiChatMessage)()
            Preferences = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            ToolFacts = New List(Of String)()
            CompanyPreferences = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            ResolvedEntities = New List(Of SilaAgentCommitments.Entity)()
        End Sub

        ''' <summary>
        ''' 0 means no open conversation was loaded; SaveTurn will then create a new one.
        ''' </summary>
        Public Property ConversationId As Long
        Public Property Summary As String
        Public Property Messages As List(Of VelratoAiChatMessage)
        Public Property Preferences As Dictionary(Of String, String)
        ''' <summary>
        ''' Number of user and assistant messages after the summary watermark; NeedsSummary compares
        ''' it with SummaryEveryMessages.
        ''' </summary>
        Public Property MessagesSinceSummary As Integer
        Public Property ToolFacts As List(Of String)
        Public Property CompanyPreferences As Dictionary(Of String, String)
        Public Property ResolvedEntities As List(Of SilaAgentCommitments.Entity)

    End Class

End Class
