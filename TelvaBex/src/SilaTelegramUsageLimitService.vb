' Guards and records per-chat daily use of the assistant in two calls: CheckAndConsumeAsync runs
' before an answer and adds one request, and RegisterTokenUsageAsync runs after it and adds that
' answer's tokens and cost. Both open their own connection, test TableExists on it, then run
' EnsureRowSql inside a serializable transaction so today's row exists before they update it. The
' two share only that row. Tokens registered by one answer are what the next CheckAndConsumeAsync
' compares with the token limit, so a request is refused only after earlier answers have pushed
' the total to or past the limit.
Imports System.Data.SqlClient

''' <summary>
''' Daily assistant usage per chat, kept in TblTelegramBotUsageLimit (one row per chat and day):
''' the request count checked against a daily limit, and the tokens and cost of each answer.
''' A company database without the table applies no daily limit.
''' </summary>
Public NotInheritable Class SilaTelegramUsageLimitService

    ''' <summary>
    ''' OBJECT_ID gives NULL when no user table of that name exists, which maps to 0 here and makes
    ''' both public methods skip all tracking.
    ''' </summary>
    Private Const TableExistsSql As String = "SELECT CASE WHEN OBJECT_ID(N'dbo.TblTelegramBotUsageLimit',N'U') IS NULL THEN 0 ELSE 1 END"
    ''' <summary>
    ''' UPDLOCK with HOLDLOCK keeps the key range locked from the existence test to the insert, so
    ''' two concurrent requests for the same chat and day cannot both insert. The lock lasts only
    ''' while the caller's transaction is open. The closing SELECT returns the counters, which are
    ''' zeros for a freshly inserted row.
    ''' </summary>
    Private Const EnsureRowSql As String =
        "IF NOT EXISTS(SELECT 1 FROM dbo.TblTelegramBotUsageLimit WITH(UPDLOCK,HOLDLOCK) WHERE ChatID=@ChatID AND UsageDate=@UsageDate) " &
        "INSERT dbo.TblTelegramBotUsageLimit(ChatID,TelegramUserID,UserNo,UsageDate,RequestCount,TokensUsed,InputTokens,OutputTokens,CachedTokens,ReasoningTokens,EstimatedCostUsd,ActualCostUsd,AiRequestCount,LastModelName) " &
        "VALUES(@ChatID,@TelegramUserID,@UserNo,@UsageDate,0,0,0,0,0,0,0,0,0,N''); " &
        "SELECT RequestCount,TokensUsed FROM dbo.TblTelegramBotUsageLimit WHERE ChatID=@ChatID AND UsageDate=@UsageDate"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Counts one request for today unless the chat already reached the daily request limit or
    ''' the daily token limit; a refused request is not counted.
    ''' </summary>
    Public Shared Function CheckAndConsumeAsync(chatId As Long, telegramUserId As Long, userNo As Long, dailyLimit As Integer,
                                                logContext As SilaAiLogContext, tokenLimit As Long) As Task(Of VelratoTelegramUsageLimitResult)
        ' The blocking ADO.NET calls run on a thread-pool thread, and any SQL exception surfaces
        ' when the caller awaits the task.
        Return Task.Run(Function()
                            ' Remaining and TokensRemaining start at the full limits, and this
                            ' object is returned unchanged when the table is missing.
                            ' result.UsageDate supplies the day key for every statement below.
                            Dim result As New VelratoTelegramUsageLimitResult() With {.DailyLimit = dailyLimit, .Remaining = dailyLimit, .TokenLimit = tokenLimit, .TokensRemaining = tokenLimit}
                            Using connection As New SqlConnection(SilaSqlExecutor.GetConnectionString())
                                connection.Open()
                                If Not TableExists(connection) Then Return result
                                ' The serializable transaction makes read, check and increment one
                                ' step. With a limit of 20 and two requests arriving at count 19,
                                ' the first reads 19 and raises the count to 20. The second waits
                                ' for that commit, reads 20, and is refused.
                                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                                    Using command = UsageCommand(connection, transaction, EnsureRowSql, chatId, telegramUserId, userNo, result.UsageDate)
                                        Using reader = command.ExecuteReader()
                                            ' The result of Read is not tested, because
                                            ' EnsureRowSql has just guaranteed that the row
                                            ' exists.
                                            reader.Read()
                                            result.CountBefore = Convert.ToInt32(reader("RequestCount"))
                                            result.TokensBefore = Convert.ToInt64(reader("TokensUsed"))
                                        End Using
                                    End Using
                                    ' After starts equal to Before, so a refused request reports
                                    ' that nothing was consumed.
                                    result.CountAfter = result.CountBefore
                                    result.TokensAfter = result.TokensBefore
                                    ' The request limit is tested first, so when both limits are
                                    ' reached the Reason is DAILY_REQUEST_LIMIT. A dailyLimit of 0
                                    ' or less refuses every request.
                                    If result.CountBefore >= dailyLimit Then
                                        result.Allowed = False : result.Reason = "DAILY_REQUEST_LIMIT"
                                    ElseIf result.TokensBefore >= tokenLimit Then
                                        result.Allowed = False : result.IsTokenLimit = True : result.Reason = "DAILY_TOKEN_LIMIT"
                                    Else
                                        ' Only RequestCount rises here. Tokens are added later by
                                        ' RegisterTokenUsageAsync, which is why TokensAfter keeps
                                        ' TokensBefore.
                                        Using command = UsageCommand(connection, transaction, "UPDATE dbo.TblTelegramBotUsageLimit SET RequestCount=RequestCount+1 WHERE ChatID=@ChatID AND UsageDate=@UsageDate", chatId, telegramUserId, userNo, result.UsageDate)
                                            command.ExecuteNonQuery()
                                        End Using
                                        result.CountAfter = result.CountBefore + 1
                                    End If
                                    ' The transaction is committed on refusal as well, which keeps
                                    ' any row that EnsureRowSql inserted.
                                    transaction.Commit()
                                End Using
                            End Using
                            ' The value is clamped at zero: with a limit of 10 and a stored count
                            ' of 12, Remaining is 0 rather than -2.
                            result.Remaining = Math.Max(0, dailyLimit - result.CountAfter)
                            result.TokensRemaining = Math.Max(0L, tokenLimit - result.TokensAfter)
                            ' Only refusals are logged, using the counters read before any change.
                            If Not result.Allowed Then SilaAiRuntimeLogger.WriteRuntimeEvent("USAGE_LIMIT_REACHED", result.Reason, New Dictionary(Of String, Object) From {{"chat_id", chatId}, {"count", result.CountBefore}, {"tokens", result.TokensBefore}})
                            Return result
                        End Function)
    End Function

    ''' <summary>Adds one answer's tokens, cost and AI request count to the chat's row for today.</summary>
    Public Shared Function RegisterTokenUsageAsync(chatId As Long, telegramUserId As Long, userNo As Long, inputTokens As Long, outputTokens As Long,
                                                   estimatedTokens As Long, cachedTokens As Long, reasoningTokens As Long, actualTokens As Long,
                                                   estimatedCost As Decimal, actualCost As Decimal, modelName As String, requestCount As Integer,
                                                   logContext As SilaAiLogContext) As Task
        Return Task.Run(Sub()
                            Using connection As New SqlConnection(SilaSqlExecutor.GetConnectionString())
                                connection.Open()
                                If Not TableExists(connection) Then Return
                                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                                    ' This makes sure today's row exists even if no check ran
                                    ' first for this chat, so the additive UPDATE always finds a
                                    ' row.
                                    Using command = UsageCommand(connection, transaction, EnsureRowSql, chatId, telegramUserId, userNo, Date.Today)
                                        command.ExecuteNonQuery()
                                    End Using
                                    ' Every counter is added to the stored value. The model name
                                    ' is replaced only when a non-blank name arrives.
                                    Using command = UsageCommand(connection, transaction,
                                        "UPDATE dbo.TblTelegramBotUsageLimit SET TokensUsed=TokensUsed+@Tokens,InputTokens=InputTokens+@Input,OutputTokens=OutputTokens+@Output," &
                                        "CachedTokens=CachedTokens+@Cached,ReasoningTokens=ReasoningTokens+@Reasoning,EstimatedCostUsd=EstimatedCostUsd+@Estimated," &
                                        "ActualCostUsd=ActualCostUsd+@Actual,AiRequestCount=AiRequestCount+@Requests,LastModelName=CASE WHEN @Model=N'' THEN LastModelName ELSE @Model END " &
                                        "WHERE ChatID=@ChatID AND UsageDate=@UsageDate", chatId, telegramUserId, userNo, Date.Today)
                                        ' Tokens counted against the limit: the measured ones, else the estimate.
                                        command.Parameters.Add("@Tokens", SqlDbType.BigInt).Value = Math.Max(0L, If(actualTokens > 0, actualTokens, estimatedTokens))
                                        ' Negative inputs are clamped to zero, so a bad count can
                                        ' never lower a stored total.
                                        command.Parameters.Add("@Input", SqlDbType.BigInt).Value = Math.Max(0L, inputTokens)
                                        command.Parameters.Add("@Output", SqlDbType.BigInt).Value = Math.Max(0L, outputTokens)
                                        command.Parameters.Add("@Cached", SqlDbType.BigInt).Value = Math.Max(0L, cachedTokens)
                                        command.Parameters.Add("@Reasoning", SqlDbType.BigInt).Value = Math.Max(0L, reasoningTokens)
                                        command.Parameters.Add("@Estimated", SqlDbType.Decimal).Value = Math.Max(0D, estimatedCost)
                                        command.Parameters.Add("@Actual", SqlDbType.Decimal).Value = Math.Max(0D, actualCost)
                                        command.Parameters.Add("@Requests", SqlDbType.Int).Value = Math.Max(0, requestCount)
                                        ' Nothing or blank becomes N'', which the CASE treats as
                                        ' "keep the previous model name".
                                        command.Parameters.Add("@Model", SqlDbType.NVarChar, 200).Value = If(modelName, "").Trim()
                                        command.ExecuteNonQuery()
                                    End Using
                                    transaction.Commit()
                                End Using
                            End Using
                        End Sub)
    End Function

    ''' <summary>
    ''' This runs on the open connection before any transaction begins, so it needs no transaction
    ''' argument.
    ''' </summary>
    Private Shared Function TableExists(connection As SqlConnection) As Boolean
        Using command As New SqlCommand(TableExistsSql, connection)
            Return Convert.ToInt32(command.ExecuteScalar()) = 1
        End Using
    End Function

    ''' <summary>
    ''' The statements share these four parameters, and each one filters on ChatID and UsageDate.
    ''' Taking .Date drops the time of day so that every call on the same day hits the same row.
    ''' </summary>
    Private Shared Function UsageCommand(connection As SqlConnection, transaction As SqlTransaction, sql As String, chatId As Long, telegramUserId As Long, userNo As Long, usageDate As Date) As SqlCommand
        Dim command As New SqlCommand(sql, connection, transaction)
        command.Parameters.Add("@ChatID", SqlDbType.BigInt).Value = chatId
        command.Parameters.Add("@TelegramUserID", SqlDbType.BigInt).Value = telegramUserId
        command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = userNo
        command.Parameters.Add("@UsageDate", SqlDbType.Date).Value = usageDate.Date
        Return command
    End Function
End Class
