' Handles three cloud-session tasks on the main ribbon form: announcing documents that were open
' during an outage, switching to another company, and a timer-driven connection health probe.
' ShowReturnedDocumentsAsync runs one pass at a time through _returnedDocumentsGate, replays the
' outage inbox, shows a single dialog and acknowledges only the resolved notes. It keeps
' unresolved keys in _displayedUnresolved so each is announced once per runtime session.
' SwitchCloudCompany blocks re-entry with _cloudSwitchBusy and waits for pending invoice approvals
' before it closes the business forms. ProbeConnectionHealth runs on each timer tick, retunes the
' interval, opens a throwaway connection under a 4-second cap, and reports the median of the last
' five latencies.
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Globalization
Imports System.IO
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraBars.Ribbon
Imports ZaldaTor.Core

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ' ================== ميزات السحابة ==================
    Private Async Function ShowReturnedDocumentsAsync(company As String, source As String) As Task
        ' Captured before any await so later checks can tell whether the session changed while
        ' this pass was waiting.
        Dim runtimeSession = VelratoSessionContext.Current
        ' Serialises notice passes so two of them cannot show or acknowledge the same notes; the
        ' Finally block always releases the gate.
        Await _returnedDocumentsGate.WaitAsync()
        Try
            If Not IsCurrentReturnNotice(runtimeSession, company) Then Exit Function
            ' A new session generation empties the set, so unresolved notes shown in an earlier
            ' session are announced again.
            If _lastDocumentsSession <> runtimeSession.Generation Then _displayedUnresolved.Clear()
            _lastDocumentsSession = runtimeSession.Generation
            _lastDocumentsGeneration = SilaCompanyLinkState.SessionGeneration
            ' Drain notes parked in the durable inbox during earlier outages first.
            Await SilaOutageDocuments.ReplayAsync(company, source)
            ' Checked again because the replay await can outlast the company or session this pass
            ' started for.
            If Not IsCurrentReturnNotice(runtimeSession, company) Then Exit Function
            Dim withWarehouse = SilaOutageDocuments.ReturnedNotes(company, source, False)
            Dim pending = SilaOutageDocuments.ReturnedNotes(company, source, True)
            ' While any note is still pending, a retry is scheduled one minute ahead; otherwise
            ' the retry time is cleared to Date.MinValue.
            _documentsRetryUtc = If(pending.Count > 0,
                DateTime.UtcNow.AddMinutes(1), Date.MinValue)
            Dim lines As New List(Of String)(withWarehouse.Values)
            For Each note In pending
                ' Add returns False for a key already in the set, so a pending note is listed only
                ' the first time in a session.
                If _displayedUnresolved.Add(note.Key) Then
                    lines.Add(note.Value & " لم يكتمل التحقق من حجزها. سيعيد البرنامج المحاولة عند الاتصال.")
                End If
            Next
            ' With nothing new to say, no dialog is shown and nothing is acknowledged.
            If lines.Count = 0 Then Exit Function
            VelratoOfflineDialogs.NoticeOne(Me, "مستندات كانت مفتوحة عند الانقطاع",
                String.Join(Environment.NewLine, lines),
                VelratoOfflineDialogs.DialogIcon.Information)
            ' If the form closed or the session changed while the dialog was up, acknowledgement
            ' is skipped so the notes remain for a later pass.
            If IsDisposed OrElse Not ReferenceEquals(runtimeSession, VelratoSessionContext.Current) Then Exit Function
            SilaOutageDocuments.Acknowledge(withWarehouse)
            For Each note In withWarehouse.Keys
                ' Drops the matching pending key, for example "a.note" becomes "a.pending", so the
                ' note can be announced again if it turns pending later.
                _displayedUnresolved.Remove(Path.ChangeExtension(note, ".pending"))
            Next
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' A failure schedules a retry only while the notice still belongs to the current
            ' session and company.
            If IsCurrentReturnNotice(runtimeSession, company) Then
                _documentsRetryUtc = DateTime.UtcNow.AddMinutes(1)
            End If
            Trace.TraceWarning("SILA_BRANCH_OUTAGE_NOTICE " & ex.GetType().Name)
        Finally
            _returnedDocumentsGate.Release()
        End Try
    End Function
    Private Async Function WaitForApprovalLedgerBeforeCompanySwitchAsync() As Task
        ' An empty string stands for having no branch connection, and then there is nothing to
        ' wait for.
        Dim branchConnection = If(OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing,
            OBJ.SQLconn.ConnectionString, "")
        ' The wait form appears only when approvals are actually pending.
        If branchConnection = "" OrElse VelratoInvoiceApprovalLedger.PendingCount(branchConnection) = 0 Then Exit Function
        DevExpress.XtraSplashScreen.SplashScreenManager.
            ShowDefaultWaitForm("تبديل الشركة", "يجري اكتمال اعتماد الفواتير...")
        Try
            Await VelratoInvoiceApprovalLedger.WaitPendingAsync(branchConnection)
        Finally
            ' Errors while closing the splash are swallowed so they cannot hide the outcome of the
            ' wait.
            Try : DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
        End Try
    End Function
    Private Async Sub SwitchCloudCompany(sender As Object, e As ItemClickEventArgs)
        ' The switch is ignored while a switch is already running, before authentication, while
        ' offline, during coordinated startup, or with no user.
        If _cloudSwitchBusy OrElse Not AuthenticatedSessionInitialized _
            OrElse Not SilaCloudRuntime.IsOnline _
            OrElse VelratoStartupCoordinator.IsCoordinatedStartup _
            OrElse OBJ.ToDec(User, Nothing) = 0 Then Exit Sub
        ' Cleared in Finally, so every exit path, including cancellation, allows a later switch.
        _cloudSwitchBusy = True
        Try
            If Not ConfirmOpenShiftBeforeExit("تبديل العميل أو الشركة", True) Then Exit Sub
            ' Approvals are drained while the business forms are still open, before they are
            ' closed.
            Await WaitForApprovalLedgerBeforeCompanySwitchAsync()
            If Not SilaCompanyNavigation.CloseBusinessForms(Me, FrmChoseCombany) Then Exit Sub
            SetUserHistory(0, 0, "تبديل الشركة", "خروج المستخدم من الشركة للانتقال إلى عميل أو شركة أخرى")
            Await VelratoStartupCoordinator.SwitchToCompanySelection(Me)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال الانتقال.", ex, "FrmMain.SwitchCloudCompany", Me,
                "تعذر إكمال الانتقال. " & ex.Message, MessageBoxIcon.Asterisk, "")
        Finally
            ' Reset so that the next exit prompts about the open shift again.
            ShiftExitPromptHandled = False
            _cloudSwitchBusy = False
        End Try
    End Sub

    Private Async Sub ProbeConnectionHealth(sender As Object, e As EventArgs)
        ' The tick is only traced while probes are failing.
        If _connectionHealthFailures > 0 Then
            Trace.WriteLine(
                DateTime.UtcNow.ToString("HH:mm:ss.fff", CultureInfo.InvariantCulture) &
                " SILA_HEALTH_TICK busy=" & _connectionHealthBusy.ToString() &
                " interval=" & If(_connectionHealthTimer Is Nothing, 0,
                    _connectionHealthTimer.Interval).ToString(CultureInfo.InvariantCulture))
        End If
        ' These three run on every tick, even when the probe itself is skipped below.
        UpdateTrialStatus()
        BindCompanyLink()
        BranchFallbackTick()
        ' Async Sub ticks can fire while an earlier probe is still awaiting, so the busy flag
        ' keeps probes from overlapping.
        If _connectionHealthBusy OrElse IsDisposed OrElse
           OBJ.SQLconn Is Nothing OrElse String.IsNullOrWhiteSpace(OBJ.SQLconn.ConnectionString) Then Exit Sub

        _connectionHealthBusy = True
        Dim connectionString = OBJ.SQLconn.ConnectionString
        SilaBranchInboxRelay.Tick(connectionString)
        SilaBranchMailboxPump.TickFromProgram(connectionString)
        ' The generation is taken before the awaits so the result is reported against the link
        ' state that existed when the probe began.
        Dim gen = SilaCompanyLinkState.SessionGeneration
        Try
            ' Base interval is 60 s online or with cached desk slimming, else 15 s. With branch
            ' profiles it drops to 3 s after any failure, otherwise to at most 10 s offline or 20
            ' s online.
            Dim interval = If(SilaCloudRuntime.IsOnline OrElse VelratoServiceJobClient.DeskSlimmingCachedOn(connectionString),
                60000, 15000)
            If VelratoBranchProfileStore.HasAny() AndAlso Not SilaCloudRuntime.IsOnline Then
                interval = If(_connectionHealthFailures > 0, 3000, Math.Min(interval, 10000))
            End If
            If VelratoBranchProfileStore.HasAny() AndAlso SilaCloudRuntime.IsOnline Then
                interval = If(_connectionHealthFailures > 0, 3000, Math.Min(interval, 20000))
            End If
            ' Assigned only on change, so an unchanged interval does not reset the timer.
            If _connectionHealthTimer IsNot Nothing AndAlso _connectionHealthTimer.Interval <> interval Then
                _connectionHealthTimer.Interval = interval
            End If
        Catch
        End Try
        ' Changing the target must not inherit the previous company's
        ' latency or failure history.
        If connectionString <> _connectionHealthLastTarget Then
            _connectionHealthSamples.Clear()
            _connectionHealthFailures = 0
            _connectionHealthLastTarget = connectionString
        End If

        Dim probe = Stopwatch.StartNew()
        Try
            ' A separate application name and a pool of at most one connection keep the probe in
            ' its own ADO.NET pool, apart from the main connection's pool.
            Dim builder As New SqlConnectionStringBuilder(connectionString) With {
                .ConnectTimeout = 3, .ApplicationName = "TelvaBex.ConnectionHealth",
                .MinPoolSize = 0, .MaxPoolSize = 1}
            Dim connectTask = Task.Run(
                Async Function()
                    Using conn As New SqlConnection(builder.ConnectionString)
                        Await conn.OpenAsync()
                    End Using
                End Function)
            ' A hard 4-second cap is added because OpenAsync can run past ConnectTimeout.
            Dim firstDone = Await Task.WhenAny(connectTask, Task.Delay(4000))
            If firstDone IsNot connectTask Then
                ' Observes the abandoned task's exception so it does not surface later as
                ' unobserved.
                connectTask.ContinueWith(
                    Sub(t)
                        If t.Exception IsNot Nothing Then t.Exception.Handle(Function(x) True)
                    End Sub, TaskContinuationOptions.ExecuteSynchronously)
                Throw New TimeoutException("connection check exceeded 4 seconds")
            End If
            Await connectTask
            ' The result is discarded if the form closed or the connection string changed during
            ' the probe.
            If Not IsDisposed AndAlso OBJ.SQLconn IsNot Nothing AndAlso connectionString = OBJ.SQLconn.ConnectionString Then
                _connectionHealthFailures = 0
                _connectionHealthSamples.Enqueue(probe.ElapsedMilliseconds)
                While _connectionHealthSamples.Count > 5
                    _connectionHealthSamples.Dequeue()
                End While
                Dim sortedSamples = _connectionHealthSamples.ToArray()
                Array.Sort(sortedSamples)
                ' Median of at most five samples: [20,25,30,80,400] gives 30, so one spike does
                ' not change the label; with four samples index 2 picks the upper middle.
                Dim latency = sortedSamples(sortedSamples.Length \ 2)
                ' Any label other than the good or medium ones shows a single red dot.
                Dim quality = SilaCloudPolicy.Quality(latency, 0)
                _connectionHealthItem.Caption =
                    If(quality = "جيد", "● ● ●",
                    If(quality = "متوسط", "● ● ○", "● ○ ○")) &
                    "  " & quality & " (" & latency.ToString() & " ms)"
                _connectionHealthItem.ItemAppearance.Normal.ForeColor =
                    If(quality = "جيد", Color.ForestGreen,
                    If(quality = "متوسط", Color.DarkOrange, Color.Firebrick))
                OfflineWorkProbe(True)
                SilaCompanyLinkState.OnProbe(connectionString, gen, True)
                BranchFallbackProbe(True, Nothing)
                OnHealthyBranchSession(connectionString)
            End If
        Catch ex As Exception
            ' Failures that belong to a stale target or a closed form are ignored.
            If IsDisposed OrElse OBJ.SQLconn Is Nothing OrElse connectionString <> OBJ.SQLconn.ConnectionString Then Exit Sub
            _connectionHealthFailures += 1
            ' Offline with branch profiles, the timer restarts at 3 s at once instead of waiting
            ' for the next tick to retune it.
            If _connectionHealthTimer IsNot Nothing AndAlso Not SilaCloudRuntime.IsOnline AndAlso
                    VelratoBranchProfileStore.HasAny() AndAlso _connectionHealthTimer.Interval > 3000 Then
                _connectionHealthTimer.Stop()
                _connectionHealthTimer.Interval = 3000
                _connectionHealthTimer.Start()
            End If
            Trace.WriteLine(
                DateTime.UtcNow.ToString("HH:mm:ss.fff", CultureInfo.InvariantCulture) &
                " SILA_HEALTH_FAIL n=" & _connectionHealthFailures.ToString(CultureInfo.InvariantCulture) &
                " ms=" & probe.ElapsedMilliseconds.ToString(CultureInfo.InvariantCulture) &
                " " & ex.GetType().Name)
            _connectionHealthItem.Caption = "○ ○ ○  " & SilaCloudPolicy.Quality(0, _connectionHealthFailures)
            _connectionHealthItem.ItemAppearance.Normal.ForeColor = Color.Firebrick
            OfflineWorkProbe(False)
            Dim denial = SilaBranchFallback.IsDenial(ex)
            ' The third argument is True on success and here carries whether the failure was a
            ' denial.
            SilaCompanyLinkState.OnProbe(connectionString, gen, denial)
            ' Branch fallback is engaged only after the link state counts the link as lost.
            If SilaCompanyLinkState.IsLost Then BranchFallbackProbe(False, ex)
        Finally
            _connectionHealthBusy = False
        End Try
    End Sub

End Class
