Imports System.Data.SqlClient

''' <summary>
''' مشغّل سيلا AI على السيرفر المركزي/السحابي: يستهلك دفعات المساعد من sila_web.AssistantTurn
''' في الخلفية دون وجود صفحة مفتوحة على الويب، ويكتب الرد في نفس الصف ليقرأه المتصفح.
''' </summary>
Public NotInheritable Class SilaWebAssistantWorker
    ''' <summary>
    ''' The constructor is private and every member is Shared, so there is one process-wide loop
    ''' rather than worker instances.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Shared ReadOnly gate As New Object
    ''' <summary>
    ''' Start cancels the previous source before it creates a new one, and Stop cancels without
    ''' replacing it; either way the loop ends at its next token check or delay.
    ''' </summary>
    Private Shared cancellation As System.Threading.CancellationTokenSource
    Private Shared running As System.Threading.Tasks.Task
    ''' <summary>
    ''' This is the connection the running loop serves. Start compares against it to decide whether
    ''' to keep the loop, and Stop clears it so the next Start always launches a new loop.
    ''' </summary>
    Private Shared scope As String = ""
    ''' <summary>
    ''' This is when RefreshState last ran the licence and quota checks. TickAsync resets it to
    ''' MinValue after a busy tick, which forces a recomputation on the next tick.
    ''' </summary>
    Private Shared lastStateUtc As DateTime = DateTime.MinValue
    ''' <summary>
    ''' MinValue makes the first Sweep run the hourly cleanup immediately.
    ''' </summary>
    Private Shared lastSweepUtc As DateTime = DateTime.MinValue
    ''' <summary>
    ''' This is the local date that TurnsToday counts for. ProcessNextAsync resets the counter when
    ''' the date changes, and StatusLine shows 0 for a stale day.
    ''' </summary>
    Private Shared turnsDay As DateTime = DateTime.MinValue

    '''' حالة السيرفر وآخر رسالة ورسائل اليوم لعرضها في سطر الرسائل الخلفي
    Public Shared Property LastState As String = "متوقف"
    Public Shared Property LastTurnUtc As DateTime = DateTime.MinValue
    Public Shared Property TurnsToday As Integer = 0

    ''' <summary>
    ''' Starts or keeps the background loop for one company connection. A repeat call with the same
    ''' connection while the loop is alive does nothing. A different connection cancels the old loop
    ''' and starts a new one.
    ''' </summary>
    Public Shared Sub Start(connection As String)
        SyncLock gate
            If Not SilaWebAvailability.IsAvailable Then
                [Stop]()
                Return
            End If
            If scope = connection AndAlso running IsNot Nothing AndAlso Not running.IsCompleted Then Return
            ' The old loop is cancelled but not awaited, so it may still finish its current tick
            ' briefly.
            If cancellation IsNot Nothing Then cancellation.Cancel()
            scope = connection : LastState = "بدء سيلا AI" : cancellation = New System.Threading.CancellationTokenSource()
            Dim token = cancellation.Token
            ' Each iteration runs one tick and then waits the seconds that tick returned. If the
            ' tick throws, the wait stays at 15 seconds.
            running = System.Threading.Tasks.Task.Run(Async Function()
                                                          ' Availability is rechecked on every iteration, so
                                                          ' switching Sila Web off ends the loop even without
                                                          ' Stop.
                                                          While Not token.IsCancellationRequested AndAlso SilaWebAvailability.IsAvailable
                                                              Dim waitSeconds = 15
                                                              Try
                                                                  waitSeconds = Await TickAsync(connection, token).ConfigureAwait(False)
                                                              Catch ex As OperationCanceledException
                                                                  ' Cancellation inside a tick, including the one
                                                                  ' Renew throws when the lease is lost, ends the loop
                                                                  ' instead of being reported as a failure.
                                                                  Exit While
                                                              Catch ex As Exception
                                                                  ' Any other error only records the exception type,
                                                                  ' and the loop carries on after the default wait.
                                                                  LastState = "تعذر إكمال دورة سيلا AI: " & ex.GetType().Name
                                                              End Try
                                                              Try
                                                                  ' The delay observes the token, so Stop interrupts
                                                                  ' the wait instead of letting it run out.
                                                                  Await Threading.Tasks.Task.Delay(TimeSpan.FromSeconds(waitSeconds), token).ConfigureAwait(False)
                                                              Catch ex As OperationCanceledException
                                                                  Exit While
                                                              End Try
                                                          End While
                                                      End Function)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Stop does not wait for the loop. A tick already in flight releases its lease in its own
    ''' Finally block.
    ''' </summary>
    Public Shared Sub [Stop]()
        SyncLock gate
            scope = ""
            If cancellation IsNot Nothing Then cancellation.Cancel()
            LastState = "متوقف"
        End SyncLock
    End Sub

    '''' دورة واحدة متزامنة تعالج دفعة واحدة
    Public Shared Function Tick(connection As String, token As System.Threading.CancellationToken) As Integer
        ' Runs TickAsync on the thread pool and blocks until it returns the seconds to wait;
        ' exceptions from the tick reach the caller.
        Return System.Threading.Tasks.Task.Run(Function() TickAsync(connection, token)).GetAwaiter().GetResult()
    End Function

    '''' هل جداول المساعد وأعمدته منشأة على قاعدة الشركة؟
    Friend Shared Function IsInstalled(c As SqlConnection) As Boolean
        Dim v = VelratoStoreRepository.Scalar(c, Nothing, "SELECT CASE WHEN OBJECT_ID(N'sila_web.AssistantTurn',N'U') IS NOT NULL AND OBJECT_ID(N'sila_web.AssistantLease',N'U') IS NOT NULL AND COL_LENGTH(N'sila_web.Settings',N'LastAssistantUtc') IS NOT NULL THEN 1 ELSE 0 END")
        ' A null scalar counts as not installed, and TickAsync then skips the company.
        Return v IsNot Nothing AndAlso Convert.ToInt32(v) = 1
    End Function

    '''' حالة سيلا AI للشركة: تُحسب كل 60 ثانية وتُكتب مع آخر نبض في Settings، وفي غير ذلك تُقرأ الحالة المخزّنة
    Private Shared Function RefreshState(connection As String) As String
        ' ComputeState runs at most once every 60 seconds per process; in between, the state
        ' stored in Settings is reused. The heartbeat LastAssistantUtc is written on every call
        ' either way.
        Dim computed As String = Nothing
        ' Example: last computed at 10:00:00 and now 10:00:45 gives 45 < 60, so the stored state
        ' is read. At 10:01:00 the state is recomputed.
        If (DateTime.UtcNow - lastStateUtc).TotalSeconds >= 60 Then
            computed = ComputeState() : lastStateUtc = DateTime.UtcNow
        End If
        Using c = New SqlConnection(connection)
            c.Open()
            If computed Is Nothing Then
                VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.Settings SET LastAssistantUtc=SYSUTCDATETIME() WHERE Id=1")
                Dim stored = VelratoStoreRepository.Scalar(c, Nothing, "SELECT AssistantState FROM sila_web.Settings WHERE Id=1")
                ' A missing or NULL stored state falls back to "ready".
                Return If(stored Is Nothing OrElse IsDBNull(stored), "ready", Convert.ToString(stored))
            End If
            ' The computed state goes out with the heartbeat, followed by the quota snapshot that
            ' ComputeState just captured.
            VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.Settings SET LastAssistantUtc=SYSUTCDATETIME(),AssistantState=@s WHERE Id=1", "@s", computed)
            ' لقطة الحصة تُكتب مع النبض نفسه
            WriteQuotaSnapshot(c, LastQuota)
            Return computed
        End Using
    End Function

    '''' حصة سيلا ويب المحسوبة في آخر تدقيق، تُكتب مع النبض إلى Settings
    Public Shared Property LastQuota As VelratoAiQuotaSnapshot

    ''' <summary>
    ''' The column check plus dynamic sp_executesql lets the batch run on a database that lacks the
    ''' quota columns, because the UPDATE is only compiled when they exist.
    ''' </summary>
    Friend Shared Sub WriteQuotaSnapshot(c As SqlConnection, snapshot As VelratoAiQuotaSnapshot)
        If snapshot Is Nothing Then Return
        ' يُتجاهل الخطأ؛ أعمدة الحصة قد لا تكون منشأة بعد على قاعدة الشركة
        Try
            ' Amounts are rounded to 4 places to match decimal(12,4), and an empty blocked scope
            ' is stored as NULL through NULLIF.
            VelratoStoreRepository.Exec(c, Nothing, "IF COL_LENGTH(N'sila_web.Settings',N'AssistantQuotaScope') IS NOT NULL " &
                "EXEC sys.sp_executesql N'UPDATE sila_web.Settings SET AssistantQuotaTier=@t,AssistantDayLimitUsd=@dl,AssistantDayUsedUsd=@du,AssistantMonthLimitUsd=@ml,AssistantMonthUsedUsd=@mu,AssistantQuotaScope=NULLIF(@sc,'''') WHERE Id=1',N'@t varchar(10),@dl decimal(12,4),@du decimal(12,4),@ml decimal(12,4),@mu decimal(12,4),@sc varchar(10)',@t=@t,@dl=@dl,@du=@du,@ml=@ml,@mu=@mu,@sc=@sc",
                "@t", snapshot.Limits.Tier, "@dl", Decimal.Round(snapshot.Limits.DailyUsd, 4), "@du", Decimal.Round(snapshot.DayCostUsd, 4),
                "@ml", Decimal.Round(snapshot.Limits.MonthlyUsd, 4), "@mu", Decimal.Round(snapshot.MonthCostUsd, 4), "@sc", If(snapshot.BlockedScope, ""))
        Catch
        End Try
    End Sub

    '''' حالة سيلا AI المشتقة من الترخيص والحصة: unlicensed أو quota أو ready
    Friend Shared Function ComputeState() As String
        ' Any exception from the licence checks is treated as unlicensed.
        Try
            If Not VelratoWebSeats.RouteAllowsWeb() OrElse Not VelratoModuleAccessService.HasVelratoAiLicence() Then Return "unlicensed"
        Catch
            Return "unlicensed"
        End Try
        '''' تدقيق الحصة: أي نطاق حجب يحوّل الحالة إلى «quota»
        Dim quota = SilaAiQuotaService.GetSnapshot("")
        ' LastQuota is set here so that RefreshState and QuotaErrorCode use the figures from this
        ' same check.
        LastQuota = quota
        ' A null snapshot counts as ready.
        If quota IsNot Nothing AndAlso quota.BlockedScope <> "" Then Return "quota"
        Return "ready"
    End Function

    '''' كود خطأ المساعد حسب نطاق حجب الحصة (إيقاف أو الشهر أو غيره)
    Friend Shared Function QuotaErrorCode() As String
        ' The property is read once so both checks see one snapshot. Example: "month" gives
        ' WEB_ASSISTANT_QUOTA_MONTH, while "day" or any other scope gives WEB_ASSISTANT_QUOTA.
        Dim quota = LastQuota
        If quota IsNot Nothing AndAlso quota.BlockedScope = "off" Then Return "WEB_ASSISTANT_OFF"
        Return If(quota IsNot Nothing AndAlso quota.BlockedScope = "month", "WEB_ASSISTANT_QUOTA_MONTH", "WEB_ASSISTANT_QUOTA")
    End Function

    '''' سياق الدور من صف AssistantTurn
    Private Shared Function ReadContext(connection As String, turnId As Guid) As String
        ' When the progress columns are not ready, turns proceed with an empty context instead of
        ' querying a column that may not exist.
        If Not SilaAssistantGateway.ProgressColumnsReady(connection) Then Return ""
        Try
            Using c = New SqlConnection(connection)
                c.Open()
                Dim v = VelratoStoreRepository.Scalar(c, Nothing, "SELECT Context FROM sila_web.AssistantTurn WHERE TurnID=@id", "@id", turnId)
                Return If(v Is Nothing OrElse IsDBNull(v), "", Convert.ToString(v))
            End Using
        Catch
            '''' سياق غير متاح لا يُسقط الدور بل يعالجه بلا سياق
            Return ""
        End Try
    End Function

    '''' استهلاك أوامر الدور المصدر المنجز بتحديث ذري، فلا تُنفَّذ إلا مرة واحدة
    Private Shared Function ConsumeSource(connection As String, source As Object) As Boolean
        ' Without a source turn there is nothing to consume, so ProcessNextAsync rejects the
        ' action as a replay.
        If source Is Nothing OrElse IsDBNull(source) Then Return False
        Using c = New SqlConnection(connection)
            c.Open()
            ' The update matches only a completed source whose actions are not yet consumed. A
            ' second action turn for the same source therefore affects 0 rows.
            Using cmd = VelratoStoreRepository.Cmd(c, Nothing, "UPDATE sila_web.AssistantTurn SET ActionsConsumedUtc=SYSUTCDATETIME() WHERE TurnID=@s AND ActionsConsumedUtc IS NULL AND State='done'", "@s", CType(source, Guid))
                Return cmd.ExecuteNonQuery() = 1
            End Using
        End Using
    End Function

    '''' كنس الأدوار العالقة، ومرة كل ساعة حذف المرفقات المنتهية والأدوار الأقدم من 30 يوماً
    Private Shared Sub Sweep(connection As String)
        ' Runs at the end of each tick while this process holds the lease.
        Using c = New SqlConnection(connection)
            c.Open()
            ' Turns processing for over 5 minutes, or pending for over 3, are marked failed with a
            ' timeout so the browser stops waiting. Example: a turn pending for 4 minutes fails,
            ' while one pending for 2 minutes waits for ProcessNextAsync.
            VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.AssistantTurn SET State='failed',ErrorCode='WEB_ASSISTANT_TIMEOUT',DoneUtc=SYSUTCDATETIME() WHERE State='processing' AND StartedUtc<DATEADD(minute,-5,SYSUTCDATETIME()); " &
                    "UPDATE sila_web.AssistantTurn SET State='failed',ErrorCode='WEB_ASSISTANT_TIMEOUT',DoneUtc=SYSUTCDATETIME() WHERE State='pending' AND ReceivedUtc<DATEADD(minute,-3,SYSUTCDATETIME());")
            ' The hourly deletes are capped at 500 rows each, so a large backlog is trimmed over
            ' several runs instead of in one long statement.
            If (DateTime.UtcNow - lastSweepUtc).TotalMinutes >= 60 Then
                VelratoStoreRepository.Exec(c, Nothing, "IF OBJECT_ID(N'sila_web.AssistantAttachment',N'U') IS NOT NULL DELETE TOP(500) FROM sila_web.AssistantAttachment WHERE ExpiresUtc<SYSUTCDATETIME();")
                VelratoStoreRepository.Exec(c, Nothing, "DELETE TOP(500) FROM sila_web.AssistantTurn WHERE ReceivedUtc<DATEADD(day,-30,SYSUTCDATETIME());")
                ' ملفّات PDF المؤقتة تُمسح بعد يوم
                SweepPdfResults()
                ' The timestamp is set only after every cleanup step returns, so a step that
                ' throws is retried on the next tick.
                lastSweepUtc = DateTime.UtcNow
            End If
        End Using
    End Sub

    '''' حذف ملفّات pdf الأقدم من يوم من مجلد النتائج
    Private Shared Sub SweepPdfResults()
        ' Errors on the folder or on any one file are ignored, so one locked file does not stop
        ' the rest.
        Try
            Dim folder = SilaPdfResultExporter.PdfFolderPath
            If Not System.IO.Directory.Exists(folder) Then Return
            ' Local time is used because GetLastWriteTime returns local time.
            Dim cutoff = Date.Now.AddDays(-1)
            For Each file In System.IO.Directory.GetFiles(folder, "*.pdf", System.IO.SearchOption.TopDirectoryOnly)
                Try
                    If System.IO.File.GetLastWriteTime(file) < cutoff Then System.IO.File.Delete(file)
                Catch
                End Try
            Next
        Catch
        End Try
    End Sub

    '''' تجديد الحجز دقيقتين أثناء معالجة الدفعة، وإلغاء الدورة إن فُقد الحجز أو عُطّل سيلا ويب
    Private Shared Sub Renew(connection As String, lease As Guid, token As System.Threading.CancellationToken)
        ' Called before every turn in the batch. Throwing here ends the batch, and the loop treats
        ' cancellation as a stop.
        SilaWebAvailability.RequireAvailable()
        token.ThrowIfCancellationRequested()
        Using c = New SqlConnection(connection)
            c.Open()
            ' The lease is extended by 2 minutes only if this tick still holds an unexpired lease
            ' and Sila Web is still enabled. Zero rows means the lease was lost or the company was
            ' disabled, so processing stops.
            Using cmd = VelratoStoreRepository.Cmd(c, Nothing, "UPDATE sila_web.AssistantLease SET UntilUtc=DATEADD(minute,2,SYSUTCDATETIME()) WHERE Id=1 AND Token=@t AND UntilUtc>SYSUTCDATETIME() AND EXISTS(SELECT 1 FROM sila_web.Settings WHERE Enabled=1)", "@t", lease)
                If cmd.ExecuteNonQuery() <> 1 Then Throw New OperationCanceledException()
            End Using
        End Using
    End Sub

    '''' سطر الرسائل الخلفي: حالة سيلا AI في الخلفية مع آخر رسالة ورسائل اليوم
    Public Shared Function StatusLine() As String
        ' Today's count shows only when turnsDay is today, so yesterday's counter reads 0 until
        ' the first turn of the new day.
        Return "سيلا AI: " & LastState & " — آخر رسالة: " & If(LastTurnUtc = DateTime.MinValue, "لا يوجد", LastTurnUtc.ToLocalTime().ToString("yyyy-MM-dd HH:mm:ss")) & " — رسائل اليوم: " & If(turnsDay = Date.Today, TurnsToday, 0).ToString()
    End Function

    ''' <summary>
    ''' This is the most assistant turns handled per tick, and the lease is renewed before each one.
    ''' </summary>
    Public Const BatchSize As Integer = 5
    Public Const BusyPollSeconds As Integer = 1
    Public Const IdlePollSeconds As Integer = 1

    ''' <summary>
    ''' Checks availability, installation and the enabled flag, then takes the company's single-row
    ''' lease. It then handles one report request and up to BatchSize turns, sweeps, and releases
    ''' the lease. It returns 15 when the company is not set up, 1 when another machine holds the
    ''' lease, and otherwise the poll interval.
    ''' </summary>
    Public Shared Async Function TickAsync(connection As String, token As System.Threading.CancellationToken) As Threading.Tasks.Task(Of Integer)
        If Not SilaWebAvailability.IsAvailable Then [Stop]() : Return 15
        ' A fresh token per tick identifies this lease holder; Renew and the release only match
        ' rows carrying it.
        Dim lease = Guid.NewGuid()
        Using c = New SqlConnection(connection)
            c.Open()
            If Not SilaWebRepository.Ready(c, Nothing) OrElse Not IsInstalled(c) Then
                LastState = "سيلا AI غير جاهز لهذه الشركة بعد؛ يحدّث سيلا قاعدة البيانات تلقائيًا عند الدخول على الجهاز الرئيسي، أو اضغط «تشغيل سيلا ويب»." : Return 15
            End If
            Dim enabled = VelratoStoreRepository.Scalar(c, Nothing, "SELECT Enabled FROM sila_web.Settings WHERE Id=1")
            If enabled Is Nothing OrElse IsDBNull(enabled) OrElse Not CBool(enabled) Then LastState = "سيلا ويب معطل لهذه الشركة" : Return 15
            ' The lease is taken only if it is free or expired, so at most one machine serves a
            ' company at a time. Returning 1 keeps this machine polling so it can take over soon
            ' after the other lease lapses.
            Using lockCommand = VelratoStoreRepository.Cmd(c, Nothing, "UPDATE sila_web.AssistantLease SET Token=@t,UntilUtc=DATEADD(minute,2,SYSUTCDATETIME()) WHERE Id=1 AND (UntilUtc IS NULL OR UntilUtc<SYSUTCDATETIME())", "@t", lease)
                If lockCommand.ExecuteNonQuery() <> 1 Then LastState = "يعمل سيلا AI على جهاز آخر" : Return 1
            End Using
        End Using
        ' The Finally runs whenever the lease was acquired, including on cancellation or error.
        Try
            '''' المعالجة تجري في نطاق خدمة الشركة مع نقل تاريخ البرنامج من المستخدم الحالي
            Dim entryUser = SilaExecutionUserContext.Current
            Dim processed = 0
            ' Turns are processed in the company service scope, while the program date fields come
            ' from the user who started the tick.
            Using SilaExecutionUserContext.BeginCompanyServiceScope()
                SilaExecutionUserContext.Current.ProgDr = entryUser.ProgDr
                SilaExecutionUserContext.Current.ProgDt = entryUser.ProgDt
                ' The state is computed once per tick, so every turn in the batch is judged by the
                ' same licence and quota state.
                Dim state = RefreshState(connection)
                '''' طلب تقرير واحد ثم حتى دفعة كاملة من رسائل المساعد
                If Await SilaReportStudioWorker.ProcessNextAsync(connection, token).ConfigureAwait(False) Then processed += 1
                ' Example: with 7 pending turns, this tick handles 5 and returns BusyPollSeconds,
                ' and the next tick takes the other 2.
                For batch = 1 To BatchSize
                    Renew(connection, lease, token)
                    ' The batch stops early when no pending turn is left.
                    If Not Await ProcessNextAsync(connection, state).ConfigureAwait(False) Then Exit For
                    processed += 1
                Next
                Sweep(connection)
            End Using
            ' Processed turns may have used up quota, so the next tick recomputes the state.
            If processed > 0 Then lastStateUtc = DateTime.MinValue
            Dim waitSeconds = If(processed > 0, BusyPollSeconds, IdlePollSeconds)
            LastState = If(processed = 0, "سيلا AI يعمل؛ لا رسائل جديدة", "سيلا AI يعمل؛ عولجت " & processed.ToString() & " رسالة")
            Return waitSeconds
        Finally
            Using c = New SqlConnection(connection)
                ' The lease is cleared only if it still carries this tick's token, so a lease
                ' another machine has taken is left alone.
                c.Open() : VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.AssistantLease SET Token=NULL,UntilUtc=NULL WHERE Id=1 AND Token=@t", "@t", lease)
            End Using
        End Try
    End Function

    ''' <summary>
    ''' Returns False only when nothing could be claimed. A turn that ends as failed still returns
    ''' True because it was taken off the queue.
    ''' </summary>
    Friend Shared Async Function ProcessNextAsync(connection As String, state As String) As Threading.Tasks.Task(Of Boolean)
        Dim row As DataRow, turnId As Guid, kind As String
        Using c = New SqlConnection(connection)
            c.Open()
            '''' التسلّم: أقدم رسالة معلّقة تُحجز ذرياً وتنتقل إلى «processing»
            Dim table = VelratoStoreRepository.Table(c, Nothing, "SET TRANSACTION ISOLATION LEVEL READ COMMITTED; " &
                ";WITH j AS(SELECT TOP(1) * FROM sila_web.AssistantTurn WITH(UPDLOCK,READPAST,ROWLOCK) " &
                "WHERE State='pending' ORDER BY ReceivedUtc) " &
                "UPDATE j SET State='processing',StartedUtc=SYSUTCDATETIME() " &
                "OUTPUT inserted.TurnID,inserted.UserNo,inserted.Kind,inserted.Input,inserted.SourceTurnID;")
            If table.Rows.Count = 0 Then Return False
            row = table.Rows(0)
        End Using
        turnId = CType(row("TurnID"), Guid) : kind = Convert.ToString(row("Kind"))
        Dim result As SilaAssistantGateway.TurnResult
        '''' رفض بلا رخصة أو عند تجاوز الحصة أو بلا مقعد للمستخدم، والأوامر المؤكدة لا تُنفَّذ إلا مرة واحدة
        If state = "unlicensed" Then
            ' Checks run in order: licence, then key or quota, then the user's AI seat, then
            ' action replay. Only a turn that passes all four reaches the gateway.
            result = New SilaAssistantGateway.TurnResult() With {.ErrorCode = "WEB_ASSISTANT_UNLICENSED"}
        ElseIf state = "no_key" OrElse state = "quota" Then
            result = New SilaAssistantGateway.TurnResult() With {.ErrorCode = If(state = "quota", QuotaErrorCode(), "WEB_ASSISTANT_FAILED")}
        ElseIf Not VelratoWebSeats.UserHoldsAi(connection, Convert.ToInt64(row("UserNo"))) Then
            result = New SilaAssistantGateway.TurnResult() With {.ErrorCode = "WEB_ASSISTANT_NO_SEAT"}
        ElseIf kind = "action" AndAlso Not ConsumeSource(connection, row("SourceTurnID")) Then
            ' An action runs only if it consumes its source's actions first; an already-consumed
            ' or unfinished source is rejected.
            result = New SilaAssistantGateway.TurnResult() With {.ErrorCode = "WEB_ASSISTANT_REPLAY"}
        Else
            Try
                ' A NULL source becomes Guid.Empty in the request.
                Dim sourceGuid = If(row("SourceTurnID") Is Nothing OrElse IsDBNull(row("SourceTurnID")), Guid.Empty, CType(row("SourceTurnID"), Guid))
                result = Await SilaAssistantGateway.HandleTurnAsync(connection, New SilaAssistantGateway.TurnRequest() With {
                    .TurnId = turnId, .UserNo = Convert.ToInt32(row("UserNo")), .Kind = kind,
                    .Input = Convert.ToString(row("Input")), .SourceTurnId = sourceGuid, .Context = ReadContext(connection, turnId)
                }).ConfigureAwait(False)
            Catch ex As Exception
                ' Gateway exceptions are recorded as failed at once, rather than leaving the turn
                ' in processing until the sweep times it out.
                result = New SilaAssistantGateway.TurnResult() With {.ErrorCode = "WEB_ASSISTANT_FAILED"}
            End Try
        End If
        '''' تسجيل نتيجة الدور ما دام لا يزال في حالة «processing»
        Using c = New SqlConnection(connection)
            c.Open()
            If result.Succeeded Then
                ' The State='processing' guard keeps a late result from overwriting a timeout the
                ' sweep has already written. Empty action keys are stored as NULL.
                VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.AssistantTurn SET State='done',Reply=@r,ActionKeys=NULLIF(@k,N''),ErrorCode=NULL,LatencyMs=@l,CostUsd=@cost,DoneUtc=SYSUTCDATETIME() WHERE TurnID=@id AND State='processing'", "@r", result.ReplyJson, "@k", result.ActionKeys, "@l", result.LatencyMs, "@cost", result.CostUsd, "@id", turnId)
            Else
                ' An empty error code becomes WEB_ASSISTANT_FAILED, so every failed row carries a
                ' code.
                VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.AssistantTurn SET State='failed',ErrorCode=@e,LatencyMs=@l,DoneUtc=SYSUTCDATETIME() WHERE TurnID=@id AND State='processing'", "@e", If(String.IsNullOrEmpty(result.ErrorCode), "WEB_ASSISTANT_FAILED", result.ErrorCode), "@l", result.LatencyMs, "@id", turnId)
            End If
        End Using
        ' The counter resets on the first turn of a new local day and counts every claimed turn,
        ' whether it succeeded or failed.
        If turnsDay <> Date.Today Then turnsDay = Date.Today : TurnsToday = 0
        TurnsToday += 1 : LastTurnUtc = DateTime.UtcNow
        Return True
    End Function
End Class
