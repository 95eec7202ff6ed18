' Runs a background loop that performs one store-integration cycle against a SQL Server database
' every 15 seconds, and records progress in LastState and, on change, in the log. Each cycle takes
' a two-minute lease row so that only one worker runs a cycle at a time. It then processes orders,
' turns queued change rows into outbox events and posts due outbox events over HTTP. Before each
' unit of work the lease is renewed, and a failed renewal aborts the cycle. A delivery that
' returns the paused action sets Settings.PausedCode, which stops sending in that cycle and in
' later ones.
Imports System.Data.SqlClient, System.Net.Http, System.Threading

Public NotInheritable Class VelratoStoreWorker
    ''' <summary>
    ''' Only Start and Stop lock this; Tick and SetState write LastState and loggedState without it.
    ''' </summary>
    Private Shared gate As New Object
    ''' <summary>
    ''' scope is the connection string of the current loop; loggedState is the last state text
    ''' written to the log, so repeats are not logged again.
    ''' </summary>
    Private Shared cancellation As CancellationTokenSource, running As Task, scope As String = "", loggedState As String = ""
    Public Shared Property LastState As String = "متوقف"
    ''' <summary>
    ''' Calling again with the same connection while the loop is still running does nothing; a
    ''' different connection cancels the old loop and starts a new one.
    ''' </summary>
    Public Shared Sub Start(connection As String)
        SyncLock gate
            If Not VelratoStoreAvailability.IsAvailable Then [Stop]() : Exit Sub
            ' After Stop, scope is empty, so the same connection starts a new loop even if the old
            ' task has not finished yet.
            If scope = connection AndAlso running IsNot Nothing AndAlso Not running.IsCompleted Then Return
            ' The old task is not awaited; it ends at its next cancellation check.
            If cancellation IsNot Nothing Then cancellation.Cancel()
            scope = connection : LastState = "بدء خدمة تكامل المتجر" : cancellation = New CancellationTokenSource()
            Dim token = cancellation.Token
            running = Task.Run(Async Function()
                                   Do While Not token.IsCancellationRequested AndAlso VelratoStoreAvailability.IsAvailable
                                       Try
                                           Await Tick(connection, token).ConfigureAwait(False)
                                       Catch ex As OperationCanceledException When token.IsCancellationRequested
                                           Exit Do
                                       Catch ex As Exception
                                           ' Only the exception type name is kept, and only in
                                           ' LastState; nothing is logged, and the next cycle runs
                                           ' after the delay.
                                           LastState = "تعذر إكمال دورة الربط: " & ex.GetType().Name
                                       End Try
                                       Try
                                           ' The 15-second gap starts after the cycle ends; a
                                           ' cancel during the wait leaves the loop.
                                           Await Task.Delay(15000, token).ConfigureAwait(False)
                                       Catch ex As OperationCanceledException
                                           Exit Do
                                       End Try
                                   Loop
                               End Function)
        End SyncLock
    End Sub
    Public Shared Sub [Stop]()
        SyncLock gate
            scope = ""
            If cancellation IsNot Nothing Then cancellation.Cancel()
            LastState = "متوقف"
        End SyncLock
    End Sub
    ''' <summary>
    ''' LastState is always updated, but the log is written only when the text differs from the last
    ''' logged text; a logging failure is only traced.
    ''' </summary>
    Private Shared Sub SetState(c As SqlConnection, text As String, level As String)
        LastState = text
        If text = loggedState Then Exit Sub
        loggedState = text
        Try
            VelratoStoreRepository.LogTo(c, Nothing, level, "worker", "state", text, Nothing, 0L)
        Catch ex As Exception
            Trace.TraceWarning("Store worker log unavailable: " & ex.GetType().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Writes only on the v2 schema; a negative secretState is stored as NULL.
    ''' </summary>
    Private Shared Sub Heartbeat(c As SqlConnection, v2 As Boolean, secretState As Integer)
        If v2 Then VelratoStoreRepository.Exec(c, Nothing, "UPDATE velrato_store.Settings SET LastWorkerUtc=SYSUTCDATETIME(),LastWorkerMachine=@m,WorkerSecretState=@s WHERE Id=1", "@m", Environment.MachineName, "@s", If(secretState < 0, DBNull.Value, CObj(secretState)))
    End Sub
    ''' <summary>
    ''' Extends the lease only if this cycle's token still owns it, it has not expired, and the
    ''' integration is enabled. For example, if a step took over two minutes, no row matches and the
    ''' cycle is aborted.
    ''' </summary>
    Private Shared Sub Renew(c As SqlConnection, lease As Guid, token As CancellationToken)
        VelratoStoreAvailability.RequireAvailable() : token.ThrowIfCancellationRequested()
        Using cmd = VelratoStoreRepository.Cmd(c, Nothing, "UPDATE velrato_store.WorkerLease SET UntilUtc=DATEADD(minute,2,SYSUTCDATETIME()) WHERE Id=1 AND Token=@t AND UntilUtc>SYSUTCDATETIME() AND EXISTS(SELECT 1 FROM velrato_store.Settings WHERE Enabled=1)", "@t", lease)
            If cmd.ExecuteNonQuery() <> 1 Then Throw New OperationCanceledException()
        End Using
    End Sub
    ''' <summary>
    ''' Reads up to 200 change rows under UPDLOCK,READPAST, so a concurrent reader skips them, and
    ''' handles them in one transaction.
    ''' </summary>
    Public Shared Sub Materialize(c As SqlConnection, token As CancellationToken)
        VelratoStoreAvailability.RequireAvailable()
        Using tx = c.BeginTransaction()
            Dim changes = VelratoStoreRepository.Table(c, tx, "SELECT TOP(200) * FROM velrato_store.Change WITH(UPDLOCK,READPAST) ORDER BY ChangeID")
            If changes.Rows.Count = 0 Then tx.Commit() : Exit Sub
            ' An 'all' marker adds product and images change rows for every item that is published
            ' or has a revision; these new rows are handled by a later call, because this batch
            ' has already been read.
            If changes.AsEnumerable().Any(Function(r) CStr(r("Kind")) = "all") Then VelratoStoreRepository.Exec(c, tx, "INSERT velrato_store.Change(ItemID,Kind) SELECT i.ItemID,'product' FROM dbo.TblItem i WHERE (EXISTS(SELECT 1 FROM velrato_store.Product p WHERE p.ItemID=i.ItemID AND p.Published=1) OR EXISTS(SELECT 1 FROM velrato_store.Revision r WHERE r.EntityKind IN('product','product_images') AND r.EntityID=CONVERT(nvarchar(100),i.ItemID))); INSERT velrato_store.Change(ItemID,Kind) SELECT i.ItemID,'images' FROM dbo.TblItem i WHERE (i.ItemImage IS NOT NULL OR EXISTS(SELECT 1 FROM velrato_store.Image g WHERE g.ItemID=i.ItemID)) AND (EXISTS(SELECT 1 FROM velrato_store.Product p WHERE p.ItemID=i.ItemID AND p.Published=1) OR EXISTS(SELECT 1 FROM velrato_store.Revision r WHERE r.EntityKind IN('product','product_images') AND r.EntityID=CONVERT(nvarchar(100),i.ItemID)))")
            ' The 'all' row has no ItemID and is skipped here. Distinct (ID, Kind) pairs mean
            ' duplicate change rows produce one event.
            For Each ch In changes.AsEnumerable().Where(Function(r) Not IsDBNull(r("ItemID"))).Select(Function(r) New With {Key .ID = CLng(r("ItemID")), Key .Kind = CStr(r("Kind"))}).Distinct().OrderBy(Function(r) r.ID).ThenBy(Function(r) r.Kind)
                token.ThrowIfCancellationRequested()
                ' Skips items that are neither published nor revised; the string EntityID check
                ' still matches revised items that are missing from TblItem.
                If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblItem i WHERE i.ItemID=@id AND (EXISTS(SELECT 1 FROM velrato_store.Product p WHERE p.ItemID=i.ItemID AND p.Published=1) OR EXISTS(SELECT 1 FROM velrato_store.Revision r WHERE r.EntityKind IN('product','product_images') AND r.EntityID=CONVERT(nvarchar(100),i.ItemID)))) OR EXISTS(SELECT 1 FROM velrato_store.Revision r WHERE r.EntityKind IN('product','product_images') AND r.EntityID=@e) THEN 1 ELSE 0 END", "@id", ch.ID, "@e", ch.ID.ToString(Globalization.CultureInfo.InvariantCulture))) = 0 Then Continue For
                ' For example, item 42 with Del=1 counts 0, so a 'product' change for it becomes
                ' product.deleted.
                Dim id = ch.ID.ToString(Globalization.CultureInfo.InvariantCulture), ev = If(ch.Kind = "images", "product.images.changed", If(Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblItem WHERE ItemID=@id AND ISNULL(Del,0)=0", "@id", ch.ID)) = 1, "product.updated", "product.deleted"))
                If ch.Kind = "images" Then VelratoStoreImages.ReconcileLegacy(c, tx, ch.ID)
                VelratoStoreRepository.Enqueue(c, tx, If(ch.Kind = "images", "product_images", "product"), id, ev, New Newtonsoft.Json.Linq.JObject From {{"external_product_id", id}})
            Next
            ' Deletes every row read, including skipped and 'all' rows; the deletions commit
            ' together with the enqueued events, so a failure rolls back both and the batch is
            ' read again.
            For Each r As DataRow In changes.Rows : VelratoStoreRepository.Exec(c, tx, "DELETE velrato_store.Change WHERE ChangeID=@id", "@id", r("ChangeID")) : Next
            tx.Commit()
        End Using
    End Sub
    Public Shared Async Function Tick(connection As String, token As CancellationToken) As Task
        If Not VelratoStoreAvailability.IsAvailable Then [Stop]() : Exit Function
        ' machine is a new Guid for each Tick, so the lease token identifies this cycle, not the
        ' computer.
        Dim repo As New VelratoStoreRepository(connection, 0L, Nothing), machine = Guid.NewGuid()
        Using c = repo.Open()
            If Not VelratoStoreRepository.Ready(c) Then LastState = "لم تتم تهيئة تكامل المتجر لهذه الشركة" : Exit Function
            Dim v2 = VelratoStoreRepository.HasV2(c, Nothing), settings = VelratoStoreRepository.Table(c, Nothing, "SELECT * FROM velrato_store.Settings WHERE Id=1").Rows(0), connector = CType(settings("ConnectorID"), Guid), hasSecret = If(SilaStoreSecrets.Exists(connection, connector), 1, 0)
            ' When the integration is disabled or unconfirmed, the cycle still writes a heartbeat
            ' and state, then exits without taking the lease.
            If Not CBool(settings("Enabled")) OrElse Not CBool(settings("BootstrapConfirmed")) Then Heartbeat(c, v2, hasSecret) : SetState(c, "التكامل معطل أو مطابقة الأصناف غير مؤكدة", "info") : Exit Function
            ' The lease is taken only when it is free or expired; any other row count means
            ' another cycle holds it.
            Using acquire = VelratoStoreRepository.Cmd(c, Nothing, "UPDATE velrato_store.WorkerLease SET Token=@t,UntilUtc=DATEADD(minute,2,SYSUTCDATETIME()) WHERE Id=1 AND (UntilUtc IS NULL OR UntilUtc<SYSUTCDATETIME())", "@t", machine)
                If acquire.ExecuteNonQuery() <> 1 Then
                    ' The owner name comes from Settings as read at the start of this cycle, and
                    ' is shown only when it is another computer.
                    Dim owner = VelratoStoreRepository.Column(Of String)(settings, "LastWorkerMachine", "")
                    LastState = "عامل الربط يعمل الآن في دورة أخرى" & If(owner <> "" AndAlso owner <> Environment.MachineName, " على الجهاز " & owner, "")
                    Exit Function
                End If
            End Using
            Try
                token.ThrowIfCancellationRequested()
                Using tx = c.BeginTransaction()
                    ' Queues a full resync at most once every six hours; the 'all' row is inserted
                    ' only when this update changed the timestamp.
                    VelratoStoreRepository.Exec(c, tx, "UPDATE velrato_store.Settings SET LastReconcileUtc=SYSUTCDATETIME() WHERE Id=1 AND (LastReconcileUtc IS NULL OR LastReconcileUtc<DATEADD(hour,-6,SYSUTCDATETIME())); IF @@ROWCOUNT=1 INSERT velrato_store.Change(Kind) VALUES('all');")
                    tx.Commit()
                End Using
                SilaStoreOrderNotifications.Sync(connection, 0L)
                ' Handles up to 10 orders, renewing the lease before each, and stops early when
                ' ProcessNext returns False.
                For i = 1 To 10
                    Renew(c, machine, token)
                    If Not SilaStoreOrders.ProcessNext(repo) Then Exit For
                Next
                Renew(c, machine, token) : Materialize(c, token)
                ' PausedCode here is the value read at the start of the cycle; a pause set during
                ' sending is picked up below.
                If Not IsDBNull(settings("PausedCode")) Then Heartbeat(c, v2, hasSecret) : SetState(c, "الإرسال متوقف: " & CStr(settings("PausedCode")), "warn") : Exit Function
                Dim secret As String
                Try
                    secret = SilaStoreSecrets.Read(connection, connector)
                Catch ex As Exception
                    ' A secret that cannot be read leaves the outbox untouched; the Finally block
                    ' still releases the lease.
                    Heartbeat(c, v2, 0) : SetState(c, "أدخل مفتاح الموصل على الجهاز الرئيسي", "warn") : Exit Function
                End Try
                Heartbeat(c, v2, 1) : Dim endpoint = VelratoStoreProtocol.Endpoint(CStr(settings("Endpoint")), VelratoStoreRepository.AllowLocalHttp(settings))
                ' Sends up to 10 events; SendOne returns False when nothing is due or sending has
                ' been paused.
                For i = 1 To 10
                    Renew(c, machine, token)
                    If Not Await SendOne(c, endpoint, connector, secret, token).ConfigureAwait(False) Then Exit For
                Next
                ' Read again because SendOne may have set PausedCode in this cycle.
                Dim pause = VelratoStoreRepository.Scalar(c, Nothing, "SELECT PausedCode FROM velrato_store.Settings WHERE Id=1")
                If IsDBNull(pause) Then
                    SetState(c, "اكتملت دورة الربط؛ قبول HTTP لا يثبت تطبيق المتجر للتغيير", "info")
                Else
                    SetState(c, "الإرسال متوقف: " & Convert.ToString(pause), "warn")
                End If
            Finally
                ' Clears the lease only if this cycle still holds it, so a lease already taken by
                ' another cycle is left alone.
                VelratoStoreRepository.Exec(c, Nothing, "UPDATE velrato_store.WorkerLease SET Token=NULL,UntilUtc=NULL WHERE Id=1 AND Token=@t", "@t", machine)
            End Try
        End Using
    End Function
    ''' <summary>
    ''' Two short transactions surround the HTTP call, so no row lock is held during network I/O.
    ''' The row claimed is the oldest one that is either pending and due, or stuck in sending with
    ''' an expired lease.
    ''' </summary>
    Private Shared Async Function SendOne(c As SqlConnection, endpoint As Uri, key As Guid, secret As String, token As CancellationToken, Optional transport As HttpMessageHandler = Nothing) As Task(Of Boolean)
        VelratoStoreAvailability.RequireAvailable()
        Dim lease = Guid.NewGuid(), row As DataRow
        Using tx = c.BeginTransaction()
            Dim rows = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) * FROM velrato_store.Outbox WITH(UPDLOCK,READPAST) WHERE (State='pending' AND NextAttempt<=SYSUTCDATETIME()) OR (State='sending' AND LeaseUntil<SYSUTCDATETIME()) ORDER BY CreatedAt,Revision")
            If rows.Rows.Count = 0 Then tx.Commit() : Return False
            row = rows.Rows(0) : VelratoStoreRepository.Exec(c, tx, "UPDATE velrato_store.Outbox SET State='sending',Attempts=Attempts+1,LeaseToken=@l,LeaseUntil=DATEADD(minute,2,SYSUTCDATETIME()) WHERE EventID=@id", "@l", lease, "@id", row("EventID")) : tx.Commit()
        End Using
        ' Attempts was read before the increment, so adding 1 gives the stored count. The delay is
        ' the larger of Retry-After and RetrySeconds plus 0–4 seconds of jitter, capped at one
        ' day; for example, a Retry-After of 100000 gives 86400.
        Dim body = CType(row("Body"), Byte()), result = Await VelratoStoreHttp.Post(endpoint, key, secret, body, token, transport).ConfigureAwait(False), code = result.Code, action = VelratoStoreProtocol.DeliveryAction(result.Status, code), attempts = CInt(row("Attempts")) + 1, delay = Math.Min(86400.0, Math.Max(result.RetryAfterSeconds, VelratoStoreProtocol.RetrySeconds(attempts) + New Random().Next(0, 5)))
        Using tx = c.BeginTransaction()
            ' The LeaseToken match drops this result if the lease expired and another sender has
            ' reclaimed the row.
            VelratoStoreRepository.Exec(c, tx, "UPDATE velrato_store.Outbox SET State=@s,LastCode=@c,NextAttempt=DATEADD(second,@d,SYSUTCDATETIME()),DeliveredAt=CASE WHEN @s='delivered' THEN SYSUTCDATETIME() ELSE NULL END,LeaseUntil=NULL,LeaseToken=NULL WHERE EventID=@id AND LeaseToken=@l", "@s", action, "@c", code, "@d", CInt(delay), "@id", row("EventID"), "@l", lease)
            ' A pause is global: it stops all sending until PausedCode is cleared.
            If action = "paused" Then VelratoStoreRepository.Exec(c, tx, "UPDATE velrato_store.Settings SET PausedCode=@c WHERE Id=1", "@c", code)
            ' An empty store code and a missing server date are stored as NULL.
            If VelratoStoreRepository.HasV2(c, tx) Then VelratoStoreRepository.Exec(c, tx, "UPDATE velrato_store.Settings SET LastHttpUtc=SYSUTCDATETIME(),LastHttpCode=@c,LastHttpStoreCode=@sc,LastHttpServerDate=@sd WHERE Id=1", "@c", code, "@sc", If(result.StoreCode <> "", CObj(result.StoreCode), DBNull.Value), "@sd", If(result.ServerDate.HasValue, CObj(result.ServerDate.Value.UtcDateTime), DBNull.Value))
            tx.Commit()
        End Using
        If action = "paused" OrElse action = "failed" Then
            Try
                ' Paused deliveries are logged as errors and failed ones as warnings; a logging
                ' failure is only traced.
                VelratoStoreRepository.LogTo(c, Nothing, If(action = "paused", "error", "warn"), "worker", code, VelratoStoreConnectionTest.DescribeCode(code), CStr(row("EventType")), 0L)
            Catch ex As Exception
                Trace.TraceWarning("Store delivery log unavailable: " & ex.GetType().Name)
            End Try
        End If
        ' Any action other than paused, including failed, lets the send loop continue.
        Return action <> "paused"
    End Function
End Class
