' Runs the main window's background behaviour. This covers falling back to a local branch copy and
' coming back online, and refreshing private-feature and report-studio menu items. It also manages
' the resident tray mode, where closing the main window hides it behind a tray icon. A named mutex
' lease allows only one resident process at a time, and a named auto-reset event lets a newer
' process ask the older one to exit. Callbacks from thread-pool waits or probes are queued with
' BeginInvoke and re-check disposal, session generation or exit flags before acting. Shared flags
' such as the exit-requested, lease and pending fields tie these paths together.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Threading
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports ZaldaTor.Core.Store.Model

Partial Public Class FrmMain
    Inherits RibbonForm

    ''' <summary>
    ''' The outer condition reduces to three checks: branch profiles exist, the database is not a
    ''' branch database, and no local copy is active. A failed probe whose exception counts as a
    ''' denial is dropped without offering any fallback.
    ''' </summary>
    Private Sub BranchFallbackProbe(ok As Boolean, failure As Exception)

        If VelratoBranchProfileStore.HasAny() AndAlso
           (Not SilaBranchMode.IsBranchDatabase OrElse VelratoConnectionSettings.LocalCopyActive) _
           AndAlso
           Not VelratoConnectionSettings.LocalCopyActive Then
            If Not ok AndAlso
               SilaBranchFallback.IsDenial(failure) Then Exit Sub
            EnsureBranchCoordinator()
            ' The session generation is captured now so that a queued callback from an earlier
            ' login is ignored if the session changed before it runs.
            Dim generationId = SilaCompanyLinkState.SessionGeneration
            BeginInvoke(New Action(Sub()
                                       If IsDisposed OrElse Not AuthenticatedSessionInitialized Then Exit Sub
                                       If generationId <> SilaCompanyLinkState.SessionGeneration Then Exit Sub
                                       ' The local-copy flag is read again inside the callback
                                       ' because it may have become active between queuing and
                                       ' running.
                                       If VelratoConnectionSettings.LocalCopyActive Then
                                           OfferReturn()
                                       Else
                                           _branchCoordinator.OnProbe(ok)
                                       End If
                                   End Sub))
        End If
    End Sub

    Private Sub BranchOfferSwitch()

        ' Starts the switch to the local copy only when the user confirms the prompt.
        If SilaBranchFallback.AskContinueOnLocal(Me) Then SwitchToLocalAsync()
    End Sub

    Private Sub OfferReturn()

        ' When return questions are turned off for this company, nothing is shown at all, not even
        ' the return button.
        If VelratoBranchSync.ReturnQuestionsOff(VelratoConnectionSettings.LocalCopyActive, BranchCompanyKey()) Then Exit Sub
        ' The return button is shown before the once-only and busy checks, so it stays available
        ' even after the automatic question has been asked.
        If _branchItems IsNot Nothing Then _branchItems.ShowReturn(True)
        If _branchReturnAsked OrElse _branchSwitchBusy Then Exit Sub
        If SilaBranchFallback.AnyDocumentDirty(Me) Then Exit Sub
        If Not BranchUserAvailable() Then Exit Sub
        ' Set before the question is shown, so that repeated probes during or after the dialog do
        ' not ask again in this session.
        _branchReturnAsked = True
        ' When the override delegate is set, its result replaces the dialog.
        If If(BranchReturnAskOverride IsNot Nothing,
            BranchReturnAskOverride(),
            SilaBranchFallback.AskReturnOnline(Me)) Then
            ReturnOnlineAsync()
        End If
    End Sub

    ''' <summary>
    ''' The manual return path ignores the asked-once flag, so the user can still return after
    ''' declining the automatic question; open unsaved documents block it with a notice instead.
    ''' </summary>
    Private Sub BranchReturnClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)

        If _branchSwitchBusy OrElse Not VelratoConnectionSettings.LocalCopyActive Then Exit Sub
        If SilaBranchFallback.AnyDocumentDirty(Me) Then
            VelratoOfflineDialogs.NoticeOne(Me, "العودة إلى العمل المتصل",
                                         "أغلق المستندات المفتوحة أو احفظها ثم أعد المحاولة.",
                                         VelratoOfflineDialogs.DialogIcon.Information)
            Exit Sub
        End If
        If SilaBranchFallback.AskReturnOnline(Me) Then ReturnOnlineAsync()
    End Sub

    ''' <summary>
    ''' Detaches from the shared Changed event when the form is disposed, so the event no longer
    ''' calls into a dead form.
    ''' </summary>
    Private Sub PrivateFeaturesDisposed(sender As Object, e As EventArgs) Handles Me.Disposed

        RemoveHandler VelratoPrivateFeatures.Changed, AddressOf PrivateFeaturesChanged
    End Sub

    Private Sub PrivateFeaturesChanged(sender As Object, e As EventArgs)

        SchedulePrivateFeaturePresentation()
    End Sub

    Private Sub SchedulePrivateFeaturePresentation()

        ' BeginInvoke needs a live window handle, so a form without a handle or one being torn
        ' down is skipped.
        If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then Exit Sub
        Try
            BeginInvoke(New Action(Sub()
                                       ' Disposal is checked again because the form may have
                                       ' closed between queuing and running.
                                       If IsDisposed OrElse Disposing Then Exit Sub
                                       RefreshPrivateFeaturePresentation()
                                   End Sub))
        Catch ex As InvalidOperationException
            Trace.TraceWarning("Main eligibility refresh skipped: " & ex.GetType().Name)
        End Try
    End Sub

    Private Sub PrivateFeaturesChildActivated(sender As Object, e As EventArgs) Handles Me.MdiChildActivate

        ' A refresh marked pending is retried each time an MDI child becomes active.
        If _privateShellRefreshPending Then SchedulePrivateFeaturePresentation()
    End Sub

    ''' <summary>
    ''' Returns True if there is any live MDI child other than the home form, any live module form,
    ''' or any live owned form other than the home form and settings forms.
    ''' </summary>
    Private Function HasOpenPrivateShellDocuments() As Boolean

        For Each child In MdiChildren
            If child Is Nothing OrElse child.IsDisposed Then Continue For
            If Not Object.ReferenceEquals(child, _workspaceHomeForm) AndAlso Not child.IsDisposed Then Return True
        Next
        For Each child In _workspaceModuleForms
            If child IsNot Nothing AndAlso Not child.IsDisposed Then Return True
        Next
        For Each ownedForm In OwnedForms
            If ownedForm Is Nothing OrElse ownedForm.IsDisposed Then Continue For
            If Object.ReferenceEquals(ownedForm, _workspaceHomeForm) OrElse TypeOf ownedForm Is FrmSetting Then Continue For
            If Not ownedForm.IsDisposed Then Return True
        Next
        Return False
    End Function

    Private Sub RefreshPrivateFeaturePresentation()

        ' Does nothing before login has finished or once final exit has begun.
        If Not AuthenticatedSessionInitialized OrElse VelratoStartupCoordinator.IsFinalExitRequested Then Exit Sub
        Dim eligible = VelratoPrivateFeatures.IsEligible()
        ResidentStatus.Visibility = If(eligible, BarItemVisibility.Always, BarItemVisibility.Never)
        ' The fingerprint joins eligibility, workspace mode, the session cache key and the
        ' permission stamp, for example "True|False|k1|7". A change to any part forces the full
        ' refresh below.
        Dim snapshot = eligible.ToString() & "|" & VelratoMainShellModeResolver.IsWorkspaceEnabled().ToString() & "|" & VelratoSessionContext.Current.CacheKey & "|" &
                       SilaPermissionEvaluator.InvalidationStamp.ToString()
        ' With the catalog-once switch on, an unchanged fingerprint and no pending refresh, the
        ' shell rebuild and security pass are skipped.
        If VelratoStartupPerformanceSwitches.CatalogOnce AndAlso snapshot = _privatePresentationFingerprint AndAlso Not _privateShellRefreshPending Then Exit Sub
        _privatePresentationFingerprint = snapshot
        RefreshMainShellModeFromSettings(True)
        ApplyNewModuleSecurity()
    End Sub

#Region "Main shell display action"

    ''' <summary>
    ''' Closing the main window while resident mode is active hides it instead of letting the close
    ''' go through.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)

        If m.Msg = &H112 Then
            ' WM_SYSCOMMAND packs extra bits into the low four bits of WParam, so they are masked
            ' off before comparing with SC_CLOSE.
            Dim command = m.WParam.ToInt64() And &HFFF0L
            If command = &HF060L AndAlso ResidentModeActive AndAlso Not residentExitRequested Then
                ' Hiding fails only when another process holds the tray lease; the second-instance
                ' prompt is then queued rather than shown inside the message handler.
                If Not HideResidentWindows() Then BeginInvoke(New Action(AddressOf HandleSecondTrayClose))
                Return
            End If
        End If
        MyBase.WndProc(m)
    End Sub

#End Region

#Region "Resident main tray process"

    ' The lease keeps the tray icon single, while the exit event hands the
    ' icon from an older process to a newer one.

    Friend ReadOnly Property HoldsTrayResidentLease() As Boolean
        Get
            Return _trayLease IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Tries once, without waiting, to own the named mutex that marks the single resident process.
    ''' On success it also opens the named exit event and starts waiting on it.
    ''' </summary>
    Private Function TryTakeTrayLease() As Boolean

        If _trayLease IsNot Nothing Then Return True
        Dim lease As Mutex = Nothing
        Try
            lease = New Mutex(False, TrayResidentLeaseName)
            Dim acquired As Boolean
            Try
                ' A zero timeout makes this an immediate test; an abandoned mutex still passes
                ' ownership to this thread, so it counts as acquired.
                acquired = lease.WaitOne(0)
            Catch ex As AbandonedMutexException
                acquired = True
            End Try
            If Not acquired Then
                lease.Dispose()
                Return False
            End If
            _trayLease = lease
            Dim exit_ = New EventWaitHandle(False, EventResetMode.AutoReset, TrayResidentExitEventName)
            ' Clears any signal left over from before, so that an earlier request does not make
            ' this process exit straight away.
            exit_.Reset()
            _trayExitEvent = exit_
            ' The wait fires at most once, on a pool thread, when another process sets the exit
            ' event.
            _trayExitWait = ThreadPool.RegisterWaitForSingleObject(exit_,
                AddressOf TrayExitSignalled, Nothing, Timeout.Infinite, executeOnlyOnce:=True)
            Return True
        Catch ex As Exception
            ' On any other failure the mutex is disposed only if it was not stored. True is still
            ' returned, so an error never stops the window from hiding.
            If lease IsNot Nothing AndAlso _trayLease Is Nothing Then lease.Dispose()
            WriteExitLog("TrayResidentLease", ex)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Unregisters the wait before disposing the event so the callback cannot fire on a disposed
    ''' handle.
    ''' </summary>
    Private Sub ReleaseTrayLease()

        Try
            If _trayExitWait IsNot Nothing Then _trayExitWait.Unregister(Nothing)
        Catch
        End Try
        _trayExitWait = Nothing
        If _trayExitEvent IsNot Nothing Then _trayExitEvent.Dispose()
        _trayExitEvent = Nothing
        If _trayLease Is Nothing Then Exit Sub
        Try
            ' Mutex ownership belongs to the acquiring thread, so ReleaseMutex can throw when
            ' called elsewhere; the error is ignored and the handle is still disposed.
            _trayLease.ReleaseMutex()
        Catch
        End Try
        _trayLease.Dispose()
        _trayLease = Nothing
    End Sub

    ''' <summary>
    ''' Runs on a thread pool thread, so the work is marshalled to the UI thread. With an infinite
    ''' timeout, timedOut is never True here.
    ''' </summary>
    Private Sub TrayExitSignalled(state As Object, timedOut As Boolean)

        Try
            If IsDisposed OrElse Not IsHandleCreated Then Exit Sub
            BeginInvoke(New Action(AddressOf TrayPeerExitRequested))
        Catch
        End Try
    End Sub

    Private Sub TrayPeerExitRequested()

        If IsDisposed OrElse residentExitRequested Then Exit Sub
        ' The flag stops RestoreResidentWindows from dropping the lease while the exit is
        ' attempted. If the exit is cancelled, the Finally block releases the lease so the other
        ' process can take over.
        _trayPeerExitRequested = True
        Try
            RestoreResidentWindows()
            RequestResidentFinalExit(False)
        Finally
            _trayPeerExitRequested = False
            If Not IsDisposed AndAlso Not residentExitRequested Then ReleaseTrayLease()
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether another holder owns the lease. If this call can take the mutex, including an
    ''' abandoned one, nobody holds it, so it is released again and False is returned.
    ''' </summary>
    Friend Shared Function TrayResidentInstanceExists() As Boolean

        Dim lease As Mutex = Nothing
        If Not Mutex.TryOpenExisting(TrayResidentLeaseName, lease) Then Return False
        Using lease
            Try
                If lease.WaitOne(0) Then
                    lease.ReleaseMutex()
                    Return False
                End If
                Return True
            Catch ex As AbandonedMutexException
                lease.ReleaseMutex()
                Return False
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Returns False when no resident process has created the event. Because the event is
    ''' auto-reset, one Set wakes a single waiter.
    ''' </summary>
    Friend Shared Function SignalTrayResidentExit() As Boolean

        Dim exitEvent As EventWaitHandle = Nothing
        If Not EventWaitHandle.TryOpenExisting(TrayResidentExitEventName, exitEvent) Then Return False
        Using exitEvent
            Return exitEvent.Set()
        End Using
    End Function

    Friend Sub HandleSecondTrayClose()

        If IsDisposed OrElse residentExitRequested Then Exit Sub
        ' A process that runs the main device services wins. It tells the user, signals the other
        ' resident to exit, and then takes the lease over itself.
        If SilaResidentServiceHost.OwnsMainDeviceServices Then
            XtraMessageBox.Show("توجد نسخة أخرى من سيلا مصغرة بجانب الساعة. هذه النسخة تشغّل خدمات الجهاز الرئيسي، لذلك ستُغلق النسخة المصغرة الأخرى وتُصغَّر هذه بدلًا منها.",
                "نسخة مصغرة واحدة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            SignalTrayResidentExit()
            StartTrayTakeover()
            Exit Sub
        End If
        ' Otherwise the user decides whether this process should exit completely; No leaves it
        ' open and visible.
        If XtraMessageBox.Show("توجد نسخة أخرى من سيلا مصغرة بجانب الساعة، ولا يُسمح إلا بنسخة مصغرة واحدة. هل تريد إغلاق هذه النسخة نهائيًا؟",
            "نسخة مصغرة واحدة", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            RequestResidentFinalExit(False)
        End If
    End Sub

    ''' <summary>
    ''' Polls every 300 ms until the old resident has released the lease, then takes the lease and
    ''' hides. Only one takeover timer runs at a time.
    ''' </summary>
    Private Sub StartTrayTakeover()

        If _trayTakeoverTimer IsNot Nothing Then Exit Sub
        Dim since = DateTime.UtcNow
        _trayTakeoverTimer = New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler _trayTakeoverTimer.Tick,
            Sub(sender As Object, e As EventArgs)
                ' On a main server, ticks return early while the services are not owned here, so
                ' the 4-second limit below is not reached during that time.
                If My.Settings.IsMainServer Then
                    If Not SilaResidentServiceHost.OwnsMainDeviceServices Then Exit Sub
                End If
                ' For example, if the peer exits after 1.2 s, the tick at about 1.5 s finds no
                ' holder. If the peer never exits, the timer stops after 4 s and the lease is
                ' still attempted.
                Dim stopped = DateTime.UtcNow - since >= TimeSpan.FromSeconds(4)
                If Not stopped AndAlso TrayResidentInstanceExists() Then Exit Sub
                _trayTakeoverTimer.Stop()
                _trayTakeoverTimer.Dispose()
                _trayTakeoverTimer = Nothing
                ' An exit that began while polling, or a lease taken by another path, cancels the
                ' takeover.
                If IsDisposed OrElse residentExitRequested OrElse _trayLease IsNot Nothing Then Exit Sub
                If TryTakeTrayLease() Then HideResidentWindows()
            End Sub
        _trayTakeoverTimer.Start()
    End Sub
    ''' <summary>
    ''' Resident mode applies on a main server whose service host does not run in this process, or
    ''' while store-order background work runs with a shell display state other than None.
    ''' </summary>
    Private ReadOnly Property ResidentModeActive() As Boolean
        Get
            Return (My.Settings.IsMainServer AndAlso Not SilaResidentServiceHost.ServiceRunsHere()) OrElse
                   (_storeOrderBackgroundActive AndAlso ShellDisplayState <> SilaMainShellDisplayState.None)
        End Get
    End Property

    Public Sub EnableResidentTray()

        ' The icon also stays visible while any windows remain hidden, so they can always be
        ' restored.
        ResidentTrayIcon.Visible = My.Settings.IsMainServer OrElse _storeOrderBackgroundActive OrElse residentHiddenWindows.Count > 0
        ResidentTrayIcon.Text = If(My.Settings.IsMainServer, "سيلا — خدمات الجهاز الرئيسي", "سيلا — إشعارات المتجر")
        ResidentExit.Caption = If(My.Settings.IsMainServer,
            "الخروج النهائي وإيقاف الخدمات",
            "الخروج النهائي وإيقاف الإشعارات")
        ResidentStatus.Visibility = If(My.Settings.IsMainServer,
                                       BarItemVisibility.Always, BarItemVisibility.Never)
    End Sub

    ''' <summary>
    ''' Returns False only when another process holds the tray lease. Outside resident mode it
    ''' returns True without hiding anything.
    ''' </summary>
    Public Function HideResidentWindows() As Boolean

        If Not ResidentModeActive Then Return True
        If Not TryTakeTrayLease() Then Return False
        EnableResidentTray()
        For Each openForm As Form In Application.OpenForms
            Dim window = openForm
            ' Each open form is followed up its owner chain, and only forms whose top owner is
            ' this main form are hidden.
            While window.Owner IsNot Nothing
                window = window.Owner
            End While
            If Object.ReferenceEquals(window, Me) AndAlso openForm.Visible AndAlso openForm.IsHandleCreated Then
                ' Hidden forms are remembered without duplicates so that a restore shows exactly
                ' these again.
                If Not residentHiddenWindows.Contains(openForm) Then residentHiddenWindows.Add(openForm)
                ShowWindow(openForm.Handle, 0) 'SW_HIDE
            End If
        Next
        Return True
    End Function

    Private Sub RestoreResidentWindows()

        ' Restoring gives up the lease, except while a peer exit request is being handled.
        If Not _trayPeerExitRequested Then ReleaseTrayLease()
        For Each hiddenForm In residentHiddenWindows
            ' 5 is SW_SHOW, the counterpart of the SW_HIDE used when hiding.
            If Not hiddenForm.IsDisposed AndAlso hiddenForm.IsHandleCreated Then ShowWindow(hiddenForm.Handle, 5)
        Next
        residentHiddenWindows.Clear()
        If IsDisposed Then Exit Sub
        ShowWindow(Handle, 5)
        Dim target As Form = Me
        ' The last modal form rooted at this window is activated instead of the main form, so an
        ' open dialog stays in front.
        For Each openForm As Form In Application.OpenForms
            If openForm.Modal AndAlso Not openForm.IsDisposed Then
                Dim owner = openForm
                While owner.Owner IsNot Nothing
                    owner = owner.Owner
                End While
                If Object.ReferenceEquals(owner, Me) Then target = openForm
            End If
        Next
        target.Activate()
    End Sub

    Private Sub ResidentTrayIcon_MouseClick(sender As Object, e As MouseEventArgs) Handles ResidentTrayIcon.MouseClick
        If e.Button = MouseButtons.Left Then RestoreResidentWindows()
        If e.Button = MouseButtons.Right Then ResidentTrayMenu.ShowPopup(Control.MousePosition)
    End Sub

    Private Sub ResidentRestore_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ResidentRestore.ItemClick
        RestoreResidentWindows()
    End Sub

    Private Sub ResidentStatus_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ResidentStatus.ItemClick
        ' The services dialog opens only for users who are eligible for private features.
        If Not VelratoPrivateFeatures.IsEligible() Then Exit Sub
        RestoreResidentWindows()
        Using servicesForm As New FrmMainDeviceServices
            Dim owner As Form = Me
            ' The dialog is owned by the last visible modal form, so it stacks above any dialog
            ' already open.
            For Each candidate In OwnedForms
                If candidate.Modal AndAlso candidate.Visible Then owner = candidate
            Next
            servicesForm.ShowDialog(owner)
        End Using
    End Sub

    Private Sub ResidentExit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ResidentExit.ItemClick
        RestoreResidentWindows()
        Dim question = If(My.Settings.IsMainServer,
            "الخروج النهائي يوقف خدمات سيلا التي شغلها هذا البرنامج. هل تريد المتابعة؟",
            "الخروج النهائي يوقف إشعارات المتجر على هذا الجهاز. تبقى الطلبات محفوظة حتى الدخول القادم. هل تريد المتابعة؟")
        ' The default button is No, so pressing Enter does not stop the services.
        If XtraMessageBox.Show(question, "الخروج النهائي",
            MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then RequestResidentFinalExit(False)
    End Sub

    Private Sub RequestResidentFinalExit(automatic As Boolean)

        If residentExitRequested Then Exit Sub
        ' The flags are set before Application.Exit so that the close interception and shutdown
        ' code see that the exit is intended.
        residentExitRequested = True
        residentAutomaticExit = automatic
        VelratoStartupCoordinator.IsFinalExitRequested = True
        Dim completed = False
        Try
            Dim exitArgs As New CancelEventArgs
            ' Up to three attempts; the exception filter lets an InvalidOperationException on the
            ' third attempt propagate, which leaves completed False.
            For attempt = 1 To 3
                Try
                    exitArgs = New CancelEventArgs
                    Application.Exit(exitArgs)
                    Exit For
                Catch ex As InvalidOperationException When attempt < 3
                End Try
            Next
            ' A form that cancels its closing leaves Cancel True, and the Finally block then
            ' resets the flags so that resident mode carries on.
            completed = Not exitArgs.Cancel
        Finally
            If Not completed AndAlso Not IsDisposed Then
                residentExitRequested = False
                residentAutomaticExit = False
                VelratoStartupCoordinator.IsFinalExitRequested = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns False outside resident mode. It returns True when closing is already cancelled, when
    ''' Windows is shutting down, or when the shell display state is None. For a manual user close
    ''' without an exit request, it cancels the close, hides the windows and returns True.
    ''' </summary>
    Private Function InterceptResidentClose(e As FormClosingEventArgs, autoClose As Boolean) As Boolean

        If Not ResidentModeActive Then Return False
        If e IsNot Nothing AndAlso e.Cancel Then Return True
        If e IsNot Nothing AndAlso e.CloseReason = CloseReason.WindowsShutDown Then Return True
        If e IsNot Nothing AndAlso e.CloseReason = CloseReason.UserClosing AndAlso Not autoClose AndAlso Not residentExitRequested Then
            e.Cancel = True
            If Not HideResidentWindows() Then BeginInvoke(New Action(AddressOf HandleSecondTrayClose))
            Return True
        End If
        If ShellDisplayState = SilaMainShellDisplayState.None Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Each shutdown step runs on its own, so one failure is logged and the later steps still run.
    ''' </summary>
    Private Sub RunExitStep(stepName As String, action As Action)

        Try
            action()
        Catch ex As Exception
            WriteExitLog(stepName, ex)
        End Try
    End Sub

    Friend Shared Function WriteExitLog(stepName As String, ex As Exception) As String
        Try
            Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                "ZalmeTor", "TelvaBex", "logs")
            Directory.CreateDirectory(folder)
            ' One log file per day under local application data, named from the invariant-culture
            ' date.
            Dim logPath = Path.Combine(folder, "exit-" & DateTime.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & ".log")
            ' Line breaks in the message are flattened so each entry starts with a single header
            ' line, followed by the stack trace.
            Dim detail = If(ex.Message, "").Replace(vbCr, " ").Replace(vbLf, " ")
            File.AppendAllText(logPath,
                DateTime.Now.ToString("HH:mm:ss", CultureInfo.InvariantCulture) & " " & stepName & " " & ex.GetType().FullName & " " & detail & Environment.NewLine &
                ex.StackTrace & Environment.NewLine, Encoding.UTF8)
            Return logPath
        Catch
            ' Logging must never be the reason shutdown fails.
            Return ""
        End Try
    End Function

    Private Sub CompleteLegacyProcessExit()

        ' Only outside resident mode, the icon is hidden and the lease freed before the process is
        ' killed. The kill ends the process at once, without the rest of the normal shutdown.
        If Not ResidentModeActive Then
            Try
                ResidentTrayIcon.Visible = False
            Catch
            End Try
            ReleaseTrayLease()
            Process.GetCurrentProcess().Kill()
        End If
    End Sub

#End Region

    Friend Sub BeginWorkspaceLoginPresentation()

        If IsDisposed OrElse Disposing OrElse Not Visible OrElse Not IsHandleCreated Then Exit Sub
        ' Only the product whose system type name matches, compared case-insensitively, and only
        ' in workspace mode gets the startup presentation.
        If Not String.Equals(CStr(TelvaBexModule.SystemTypeName), CStr(TelvaBexModule.VelratoName), StringComparison.OrdinalIgnoreCase) Then Exit Sub
        If VelratoMainShellModeResolver.Resolve() <> SilaMainShellMode.Workspace Then Exit Sub
        ' An existing live presentation is reused, so repeated calls do not stack several of them.
        If _workspaceStartupPresentation Is Nothing OrElse _workspaceStartupPresentation.IsDisposed Then
            _workspaceStartupPresentation = New VelratoWorkspaceStartupPresentation(Me)
        End If
    End Sub

    Friend Sub CancelWorkspaceLoginPresentation()

        ' The field is cleared before Dispose so that a nested call during disposal finds nothing
        ' to dispose again.
        Dim presentation = _workspaceStartupPresentation
        _workspaceStartupPresentation = Nothing
        If presentation IsNot Nothing Then presentation.Dispose()
    End Sub

    Private Sub InstallReportStudio(sender As Object, e As EventArgs) Handles Me.Shown
        ' The probe reads this form's state later, so it is installed once the form is shown and
        ' cleared again in the FormClosed handler.
        SilaReportStudioAccess.WorkspaceShellProbe =
            Function() Not IsDisposed AndAlso _shellDisplayState = SilaMainShellDisplayState.Workspace
        If Not SilaReportStudioAccess.IsSilaProduct() Then
            BarReportStudio.Visibility = BarItemVisibility.Never
            Return
        End If
        ' Inside the product the item stays visible but is enabled only when the permission check
        ' returns no denial text.
        BarReportStudio.Enabled = ReportStudioAvailable()
    End Sub

    Private Sub ApplyReportStudioGate()

        ' Outside the product the report-studio command and its page are hidden and disabled.
        If SilaReportStudioAccess.IsSilaProduct() Then Return
        BarReportStudio.Visibility = BarItemVisibility.Never
        BarReportStudio.Enabled = False
        ReportStudioPage.Visible = False
    End Sub

    Private Sub ReportStudioShellClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        SilaReportStudioAccess.WorkspaceShellProbe = Nothing
    End Sub

    Private Function ReportStudioAvailable() As Boolean
        Return ReportStudioCommandAvailable()
    End Function

    Friend Shared Function ReportStudioCommandAvailable() As Boolean
        ' An empty denial text means allowed; any other text is the reason it is refused.
        Return ReportStudioCommandDenial() = String.Empty
    End Function

    ''' <summary>
    ''' Begin and End bracket a batch of checks. The memo only works with the catalog-once switch
    ''' on, and Nothing marks a result not yet computed.
    ''' </summary>
    Private Shared Sub BeginReportStudioDenialMemo()
        _reportStudioDenialMemoValue = Nothing
        _reportStudioDenialMemoActive = VelratoStartupPerformanceSwitches.CatalogOnce
    End Sub

    Private Shared Sub EndReportStudioDenialMemo()
        _reportStudioDenialMemoActive = False
        _reportStudioDenialMemoValue = Nothing
    End Sub

    Private Shared Function ReportStudioCommandDenial() As String
        If Not _reportStudioDenialMemoActive Then Return ReportStudioCommandDenialLive()
        ' The first live result in a memo window, whether allowed or denied, is reused for every
        ' later check until the window ends.
        If _reportStudioDenialMemoValue Is Nothing Then _reportStudioDenialMemoValue = ReportStudioCommandDenialLive()
        Return _reportStudioDenialMemoValue
    End Function

    Private Shared Function ReportStudioCommandDenialLive() As String
        Try
            Dim context = VelratoReportStudioContext.CaptureNative()
            If Not context.CaptureValid Then Return If(String.IsNullOrWhiteSpace(context.DeniedReason), "تعذر تجهيز سياق التقرير.", context.DeniedReason)
            If Not SilaReportStudioAccess.IsSilaProduct() Then Return "استوديو التقارير متاح في نظام سيلا."
            ' Demand signals refusal by throwing, and the exception message becomes the denial
            ' text in the Catch block.
            Call SilaReportStudioService.Demand(context)
            Return String.Empty
        Catch ex As Exception
            Return If(String.IsNullOrWhiteSpace(ex.Message), "تعذر التحقق من صلاحية التقرير.", ex.Message)
        End Try
    End Function

    Private Sub OpenReportStudio(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarReportStudio.ItemClick
        Try
            ' Permission is demanded again at click time because it may have changed since the
            ' item was enabled.
            SilaReportStudioService.Demand(VelratoReportStudioContext.CaptureNative())
            For Each openForm As Form In My.Application.OpenForms
                ' An already open studio window is activated instead of opening a second one.
                If TypeOf openForm Is FrmSilaStudio Then
                    ActivateWorkspaceFloatingForm(openForm)
                    Exit Sub
                End If
            Next
            ShowWorkspaceAwareForm(New FrmSilaStudio(), Me)
        Catch ex As Exception
            XtraMessageBox.Show(Me, ex.Message, "استوديو تقارير سيلا")
        End Try
    End Sub

    Private Sub RememberClosedDocumentNotice(company As String, notes As List(Of String))

        ' Notes from another company, compared case-insensitively, are discarded. For example,
        ' switching from "A" to "B" empties the text before B's notes are added.
        If Not String.Equals(_closedDocumentCompany, company, StringComparison.OrdinalIgnoreCase) Then
            _closedDocumentText = Nothing
        End If
        _closedDocumentCompany = company
        ' Even an empty list records the company, so a later change of company is still detected.
        If notes.Count = 0 Then Exit Sub
        Dim note = String.Join(Environment.NewLine, notes)
        ' Notes build up across calls, each batch joined to the earlier text with a newline.
        _closedDocumentText = If(String.IsNullOrEmpty(_closedDocumentText),
            note, _closedDocumentText & Environment.NewLine & note)
    End Sub

    Private Sub HideClosedDocumentNotice()

        If _closedDocumentPanel Is Nothing Then Exit Sub
        ' The panel is disposed and the field cleared, so calling this again, or with no panel,
        ' does nothing.
        _closedDocumentPanel.Dispose()
        _closedDocumentPanel = Nothing
    End Sub

#Region "Main workspace home page"

#End Region

#Region "Main shell display state"

#End Region

End Class
