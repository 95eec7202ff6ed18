' Builds and updates the main form's status-bar indicators for connection health, the selected
' cloud company and trial, and branch (local copy) mode. The first Shown event creates the items,
' starts a 15-second timer on ProbeConnectionHealth, attaches the offline shell and probes once at
' once; FormClosed cancels the probe token and disposes the timer. Branch items are created lazily
' by EnsureBranchItems once the health item exists. BranchFallbackTick then refreshes notes,
' pending counts and the branch status text, depending on whether a local copy is active. Callers
' reset _branchPendingStamp to Date.MinValue before RefreshBranchPending when a refresh must not
' be throttled.
Imports DevExpress.XtraBars

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Shared fields belong to the class, so every FrmMain instance uses the same gate, timestamp
    ''' map and image cache; BrandImages keys compare ordinally, so case matters.
    ''' </summary>
    Private Shared ReadOnly ReminderSyncGate As New Object
    Private Shared ReadOnly ReminderSyncLastUtc As New Dictionary(Of String, Date)
    Private Shared ReadOnly BrandImages As New Dictionary(Of String, Image)(StringComparer.Ordinal)

    Private Sub ConnectionHealthShown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Guards against a second Shown event, which would duplicate the items, the timer and the
        ' click handlers.
        If _connectionHealthItem Is Nothing Then
            _connectionHealthItem = New BarStaticItem With {.Caption = "● ○ ○  جارٍ فحص الاتصال"}
            RibbonControl1.Items.Add(_connectionHealthItem)
            _cloudTrialItem = New BarStaticItem
            ' The cloud switch and activation items are made here with the trial item (their handlers follow).
            _cloudActivateItem = New BarButtonItem With {.Caption = "تفعيل"}
            _cloudSwitchItem = New BarButtonItem With {.Caption = "تبديل الشركة"}
            RibbonControl1.Items.AddRange({_cloudTrialItem, _cloudActivateItem, _cloudSwitchItem})
            RibbonStatusBar1.ItemLinks.Add(_cloudTrialItem)
            RibbonStatusBar1.ItemLinks.Add(_cloudActivateItem)
            ' Insert at 0 puts the company switch first on the status bar, ahead of links already
            ' there.
            RibbonStatusBar1.ItemLinks.Insert(0, _cloudSwitchItem)
            AddHandler _cloudSwitchItem.ItemClick, AddressOf SwitchCloudCompany
            AddHandler _cloudActivateItem.ItemClick, Sub() ShowCloudActivation()
            ' Math.Min keeps the insert index within the current link count, so Insert cannot go
            ' out of range.
            RibbonStatusBar1.ItemLinks.Insert(Math.Min(2, RibbonStatusBar1.ItemLinks.Count), _connectionHealthItem)
            _connectionHealthTimer = New Timer With {.Interval = 15000}
            AddHandler _connectionHealthTimer.Tick, AddressOf ProbeConnectionHealth
            _connectionHealthTimer.Start()
            OfflineWorkAttach()
            ' Probes right away so the indicator does not show the checking caption for the first
            ' 15 seconds.
            ProbeConnectionHealth(Me, EventArgs.Empty)
        End If
    End Sub
    Friend Sub ShowConnectionHealthLost()
        If _connectionHealthItem IsNot Nothing Then
            _connectionHealthItem.Caption = "○ ○ ○  " & SilaCloudPolicy.Quality(0, 2)
            _connectionHealthItem.ItemAppearance.Normal.ForeColor = Color.Firebrick
            ' Clearing the samples makes quality after a loss be computed only from probes taken
            ' after it.
            _connectionHealthSamples.Clear()
        End If
    End Sub
    Private Sub ConnectionHealthClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Cancels any in-flight probe before the timer is disposed, so no probe keeps running
        ' against a closed form.
        _connectionHealthCancellation.Cancel()
        If _connectionHealthTimer IsNot Nothing Then _connectionHealthTimer.Dispose()
    End Sub
    Private Sub UpdateTrialStatus()
        If _cloudTrialItem IsNot Nothing Then
            ' The switch item shows only while online and is enabled only when no switch is
            ' running, the session is authenticated, the user value from TelvaBexModule.OBJ.ToDec
            ' is nonzero, and startup is not coordinated.
            _cloudSwitchItem.Visibility = If(
                SilaCloudRuntime.IsOnline,
                BarItemVisibility.Always,
                BarItemVisibility.Never)
            _cloudSwitchItem.Enabled = Not _cloudSwitchBusy AndAlso
                AuthenticatedSessionInitialized AndAlso
                TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing) <> 0 AndAlso
                Not VelratoStartupCoordinator.IsCoordinatedStartup
            ' Server and database fields are the inverse of the switch item: shown only while
            ' offline.
            TxtServerName.Visibility = If(SilaCloudRuntime.IsOnline, BarItemVisibility.Never, BarItemVisibility.Always)
            TxtDataBaseName.Visibility = If(SilaCloudRuntime.IsOnline, BarItemVisibility.Never, BarItemVisibility.Always)
            BarStaticItem5.Visibility = If(SilaCloudRuntime.IsOnline, BarItemVisibility.Never, BarItemVisibility.Always)
            Dim selected = SilaCloudRuntime.SelectedCloudCompany
            ' A trial needs Features; the activate button also needs Lifecycle "TrialActive", so
            ' an active or expired company never shows it.
            Dim cloudTrial = selected IsNot Nothing AndAlso selected.Features IsNot Nothing
            _cloudTrialItem.Visibility = If(
                selected Is Nothing,
                BarItemVisibility.Never,
                BarItemVisibility.Always)
            _cloudActivateItem.Visibility = If(
                cloudTrial AndAlso selected.Lifecycle = "TrialActive",
                BarItemVisibility.Always,
                BarItemVisibility.Never)
            ' Caption is customer / company — trial text, and empty when no cloud company is
            ' selected.
            _cloudTrialItem.Caption = If(
                selected Is Nothing,
                "",
                SilaCloudRuntime.Profile.CustomerName & " / " & selected.CompanyName & " — " & SilaCloudRuntime.TrialCaption(selected))
        End If
    End Sub
    Private Sub OfflineWorkAttach()
        Try
            VelratoOfflineShell.Attach(New VelratoOfflineHost With {
                .Owner = Me,
                .IsConnected = Function() _connectionHealthFailures = 0
                })
        Catch ex As Exception
            ' Attach failure is logged by type name only and the form keeps running without
            ' offline work.
            Trace.WriteLine("Offline work attach failed: " & ex.GetType().Name)
        End Try
    End Sub
    Private Sub OfflineWorkProbe(ok As Boolean)
        Try
            ' Probe results are not passed to the offline shell while the app runs on a branch
            ' database.
            If SilaBranchMode.IsBranchDatabase Then Return
            VelratoOfflineShell.OnProbe(ok)
        Catch ex As Exception
            Trace.WriteLine("Offline work probe hook failed: " & ex.GetType().Name)
        End Try
    End Sub
    Private Function BranchCompanyKey() As String
        Dim local = VelratoConnectionSettings.LocalCopy
        ' With no local copy, the key falls back to DataBaseName; Convert.ToString turns Nothing
        ' into an empty string.
        Return If(local Is Nothing, Convert.ToString(DataBaseName), local.CompanyDatabase)
    End Function
    Private Sub EnsureBranchItems()
        ' Runs only once, and only after ConnectionHealthShown has built the health item, so
        ' branch items join a status bar that is already set up.
        If _branchItems IsNot Nothing OrElse _connectionHealthItem Is Nothing Then Return
        _branchItems = New VelratoBranchStatusItems(RibbonControl1, RibbonStatusBar1)
        AddHandler _branchItems.Status.ItemClick, AddressOf BranchStatusClick
        AddHandler _branchItems.SyncItem.ItemClick, AddressOf BranchSyncClick
        AddHandler SilaBranchMailboxTransport.AnswersApplied, AddressOf BranchMailboxAnswersApplied
        ' AnswersApplied is a shared event, so the handler is removed on Disposed; otherwise the
        ' transport would keep a reference to the disposed form and keep calling it.
        AddHandler Me.Disposed, Sub(s, a)
                                    RemoveHandler SilaBranchMailboxTransport.AnswersApplied, AddressOf BranchMailboxAnswersApplied
                                End Sub
    End Sub
    Private Sub BranchMailboxAnswersApplied(sender As Object, e As EventArgs)
        Try
            If Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return
            ' The event may be raised off the UI thread; BeginInvoke moves the work there, and the
            ' lambda checks IsDisposed again because the form may close before it runs.
            Me.BeginInvoke(CType(Sub()
                                     If Not Me.IsDisposed AndAlso VelratoConnectionSettings.LocalCopyActive Then
                                         _branchPendingStamp = Date.MinValue
                                         RefreshBranchPending()
                                     End If
                                 End Sub, System.Action))
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is ObjectDisposedException

        End Try
    End Sub
    ''' <summary>
    ''' Order matters: guards first, then items, notes, and binding proof or pending refresh, and
    ''' last the status text that uses those results.
    ''' </summary>
    Private Sub BranchFallbackTick()
        If Not VelratoBranchProfileStore.HasAny() Then Return
        ' A branch database that is not running as the active local copy gets no fallback
        ' handling.
        If SilaBranchMode.IsBranchDatabase AndAlso Not VelratoConnectionSettings.LocalCopyActive Then Return
        If Me.IsDisposed OrElse Not AuthenticatedSessionInitialized Then Return
        EnsureBranchItems()
        If _branchItems Is Nothing Then Return
        ApplyBranchNotes()
        Dim onLocal = VelratoConnectionSettings.LocalCopyActive
        If Not onLocal Then ProveBranchBinding()
        If onLocal Then
            RefreshBranchPending()
            ' While on the local copy, the online probe runs only when ReturnQuestionsOff returns
            ' False for this company key.
            If Not VelratoBranchSync.ReturnQuestionsOff(True, BranchCompanyKey()) Then ProbeOnlineWhileLocal()
        End If
        ApplyBranchStatus(onLocal)
    End Sub
    Private Sub ApplyBranchNotes()
        If _branchItems Is Nothing Then Return
        ' Throttled to once every 30 seconds; the stamp is set before the work, so a failed read
        ' also waits 30 seconds.
        If (Date.UtcNow - _branchNoteStamp).TotalSeconds < 30 Then Return
        _branchNoteStamp = Date.UtcNow
        Try
            Dim branch = VelratoConnectionSettings.LocalCopy
            If branch Is Nothing Then Return
            Dim notesStoreKey = SilaBranchOutboxHost.StoreKeyFor(branch.ConnectionString(30))
            Dim restoreNote = VelratoBranchMachineStore.TakeRestoreNote(notesStoreKey)
            If restoreNote.Length > 0 Then _branchItems.ShowNotice(restoreNote)
            Dim reconcile = SilaBranchReconcile.ReadNote(notesStoreKey)
            Dim mirrorWarning = VelratoBranchMachineStore.ReadMirrorWarning(notesStoreKey)
            ' Reconcile text and tip are used only when Differences is above zero.
            Dim reconcileText = If(reconcile IsNot Nothing AndAlso reconcile.Differences > 0, reconcile.Text, String.Empty)
            Dim reconcileTip = If(reconcile IsNot Nothing AndAlso reconcile.Differences > 0, reconcile.Tip, String.Empty)
            If mirrorWarning.Length > 0 Then
                ' Example: reconcile text "D" and mirror warning "M" give "D · M"; the tip joins
                ' them with a line feed instead.
                reconcileText = If(reconcileText.Length > 0, reconcileText & " · " & mirrorWarning, mirrorWarning)
                reconcileTip = If(reconcileTip.Length > 0, reconcileTip & vbLf & mirrorWarning, mirrorWarning)
            End If
            _branchItems.SetReconcile(reconcileText, reconcileTip)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.TraceWarning("SILA_BRANCH_NOTES_FAILED " & ex.GetType().Name)
        End Try
    End Sub
    Private Sub ApplyBranchStatus(onLocal As Boolean)
        If _branchItems Is Nothing Then Return
        Dim branch = VelratoConnectionSettings.LocalCopy
        ' The branch profile is loaded only on the local copy; otherwise it stays Nothing and
        ' AlwaysLocal cannot apply.
        Dim branchProfile = If(onLocal AndAlso branch IsNot Nothing,
            VelratoBranchProfileStore.TryLoad(branch.CompanyDatabase), Nothing)
        ' Precedence: always-local profile, then plain local copy, then lost connection, else
        ' online.
        If branchProfile IsNot Nothing AndAlso branchProfile.AlwaysLocal Then
            _branchItems.ShowAlwaysLocal(branchProfile.LastSyncUtc, branchProfile.LastRefreshUtc,
                                         _branchPending, Date.UtcNow, _branchInCloud)
        ElseIf onLocal AndAlso branch IsNot Nothing Then
            _branchItems.ShowLocal(branch.LastRefreshUtc, _branchPending, Date.UtcNow, _branchInCloud)
            _branchItems.ShowReturn(_branchReturnReady)
        ElseIf _branchLost Then
            _branchItems.ShowLost()
        Else
            _branchItems.ShowOnline()
        End If
    End Sub
    Friend Sub ReapplySessionBranchIndicator()
        If Me.IsDisposed Then Return
        RefreshBranchStatus()
        ' Shows any link of TxtBranchName that is hidden while the item itself is set to Always.
        For Each branchLink As BarItemLink In TxtBranchName.Links
            If TxtBranchName.Visibility = BarItemVisibility.Always AndAlso Not branchLink.Visible Then
                branchLink.Visible = True
            End If
        Next
    End Sub
    Private Sub RefreshBranchPendingNow()
        Try
            If Me.IsDisposed OrElse _branchItems Is Nothing OrElse Not VelratoConnectionSettings.LocalCopyActive Then Return
            ' Example: a refresh 1.2 seconds ago is skipped; once 3 seconds have passed, the stamp
            ' is cleared and the refresh runs.
            If (Date.UtcNow - _branchPendingStamp).TotalSeconds < 3 Then Return
            _branchPendingStamp = Date.MinValue
            RefreshBranchPending()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.TraceWarning("SILA_BRANCH_PENDING_NOW_FAILED " & ex.GetType().Name)
        End Try
    End Sub
    Private Sub ReadAnswersAfterReturn(localConnection As String)
        Try
            ' Fires after 5 seconds and is not awaited; the catch covers only scheduling, not the
            ' delayed call, and Return 0 makes the lambda a Function for ContinueWith.
            Task.Delay(TimeSpan.FromSeconds(5)).ContinueWith(Function()
                                                                 VelratoBranchSync.ReturnQuestionsOff(True, VelratoConnectionSettings.DatabaseOf(localConnection))
                                                                 Return 0
                                                             End Function)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.TraceWarning("SILA_BRANCH_ANSWERS_AFTER_RETURN_FAILED " & ex.GetType().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Switching MDI child windows triggers a throttled pending refresh.
    ''' </summary>
    Private Sub BranchPendingChildActivated(sender As Object, e As EventArgs) Handles Me.MdiChildActivate
        RefreshBranchPendingNow()
    End Sub
    Private Sub BranchStatusClick(sender As Object, e As ItemClickEventArgs)
        ' On the local copy, a ready return wins over opening the sync screen; when lost and not
        ' on the local copy, the user is offered the switch instead.
        If VelratoConnectionSettings.LocalCopyActive AndAlso _branchItems IsNot Nothing AndAlso _branchItems.ReturnReady Then
            BranchReturnClick(sender, e)
        ElseIf VelratoConnectionSettings.LocalCopyActive Then
            OpenBranchSyncScreen()
        ElseIf _branchLost Then
            BranchOfferSwitch()
        Else
            OpenBranchSyncScreen()
        End If
    End Sub
    Private Sub OpenBranchSyncScreen()
        ' Keeps one outbox window: an open, undisposed one is activated instead of opening
        ' another.
        If Application.OpenForms.OfType(Of FrmBranchOutbox).Any(Function(f) Not f.IsDisposed) Then
            Application.OpenForms.OfType(Of FrmBranchOutbox).First(Function(f) Not f.IsDisposed).Activate()
            Return
        End If
        RefreshBranchPendingNow()
        FrmBranchOutbox.OpenOnBranch(Me)
        ' After OpenOnBranch returns, the stamp is cleared so the pending count is read again at
        ' once.
        If VelratoConnectionSettings.LocalCopyActive Then
            _branchPendingStamp = Date.MinValue
            RefreshBranchPending()
        End If
    End Sub
    Private Sub EnsureBranchCoordinator()
        If _branchCoordinator Is Nothing Then
            ' Built once. The first lambda lets the coordinator act only off the local copy, when
            ' authenticated and a profile exists; BranchAskOverride, when set, replaces the
            ' dialog; the last callback stores the lost flag and redraws the status.
            _branchCoordinator = SilaBranchFallback.CreateLossCoordinator(
                Function() Not VelratoConnectionSettings.LocalCopyActive AndAlso
                           AuthenticatedSessionInitialized AndAlso
                           VelratoBranchProfileStore.TryLoad(BranchCompanyKey()) IsNot Nothing,
                AddressOf BranchUserAvailable,
                Function() If(BranchAskOverride IsNot Nothing,
                              BranchAskOverride.Invoke(),
                              SilaBranchFallback.AskContinueOnLocal(Me)),
                AddressOf SwitchToLocalAsync,
                Sub(lost)
                    _branchLost = lost
                    ApplyBranchStatus(VelratoConnectionSettings.LocalCopyActive)
                End Sub)
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when no reason to hold back the prompt is found. Checks run in order and
    ''' the first hit wins: minimized or disposed, no active form, a visible modal form, a save in
    ''' progress, then input in the last 3000 ms.
    ''' </summary>
    Private Function BranchUserAvailable() As Boolean
        Dim why As String = Nothing
        If Me.IsDisposed OrElse Me.WindowState = FormWindowState.Minimized Then
            why = "minimized"
        ElseIf Form.ActiveForm Is Nothing Then
            why = "not-active"
        Else
            For Each f As Form In Application.OpenForms
                If f.Modal AndAlso f.Visible AndAlso Not f.IsDisposed Then
                    why = "modal:" & f.Name
                    Exit For
                End If
            Next
            If why Is Nothing AndAlso SilaBranchFallback.SaveInProgress() Then why = "saving"
            If why Is Nothing AndAlso VelratoIdleLogout.IdleMilliseconds() < 3000 Then why = "typing"
        End If
        ' Logs a UTC time with invariant culture plus the reason, or "yes" when available.
        Trace.WriteLine(Date.UtcNow.ToString("HH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture) &
                        " SILA_BRANCH_ASK_AVAILABLE " & If(why, "yes"))
        Return why Is Nothing
    End Function
End Class
