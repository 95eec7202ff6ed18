' Partial main-form members that open invoice forms, refresh the alert badge, start the religious
' runtime service, re-check the user session when the form is activated, and delay closing until
' pending invoice approvals finish. Each method is an Async Sub, so callers never wait for it.
' Each uses a flag, a key set or a version counter to ignore or abandon overlapping runs. Several
' capture VelratoSessionContext.Current.CacheKey before an await and compare it afterwards,
' dropping the result if the session changed in between.
Imports System.Runtime.CompilerServices
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraSplashScreen
Partial Public Class FrmMain

    ''' <summary>
    ''' Builds and shows a FrmFatora, either taken from a prepared spare or newly constructed. When
    ''' neither allowMultiple nor a document ID is given, an already open matching form is brought
    ''' forward instead.
    ''' </summary>
    Private Async Sub ShowFatoraFromMain(formTypeNumber As Integer,
                                  formTitle As String,
                                  Optional allowMultiple As Boolean = False,
                                  Optional openInMainTab As Boolean = False,
                                 Optional selectedFatoraID As Long = 0,
                                 Optional selectedDocumentTypeSheet As Integer = 0,
                                 Optional ownerForm As Form = Nothing)

        ' The open-form lookup is skipped when several copies are allowed or a specific document
        ' is requested, because those cases always want a new form.
        If Not allowMultiple AndAlso selectedFatoraID = 0 AndAlso ActivateOpenFatora(formTypeNumber, formTitle, ownerForm) Then Exit Sub
        Dim invoicePendingKey As String = Nothing

        If Not allowMultiple AndAlso selectedFatoraID = 0 Then
            ' RuntimeHelpers.GetHashCode hashes the owner by reference, ignoring any GetHashCode
            ' override. Form type 5 with no owner gives the key "5|0".
            Dim ownerKey As String = If(ownerForm Is Nothing, "0", RuntimeHelpers.GetHashCode(ownerForm).ToString(Globalization.CultureInfo.InvariantCulture))
            invoicePendingKey = formTypeNumber.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & ownerKey
            ' Add fails while an open with the same key is still in progress. The awaits below
            ' leave a gap before the form appears, so a repeated request in that gap is dropped.
            If Not PendingInvoiceOpens.Add(invoicePendingKey) Then Exit Sub
        End If

        ' Captured so that a session switch during the awaits below can be detected.
        Dim startupSessionCacheKey As String = VelratoSessionContext.Current.CacheKey
        Dim invoiceStopwatch As System.Diagnostics.Stopwatch = Nothing
        Dim usedInvoiceSpare As Boolean

        If VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then
            invoiceStopwatch = System.Diagnostics.Stopwatch.StartNew()
        End If

        Try
            Try
                ' The warm-up is started but not awaited, and any synchronous exception is
                ' swallowed, so it never blocks opening the form.
                VelratoInvoiceStartupCache.WarmUpCommonInvoiceDataAsync(Nothing)
            Catch
            End Try

            Dim invoiceForm As FrmFatora = Nothing
            If VelratoStartupPerformanceSwitches.InvoiceSpare Then
                invoiceForm = TakeInvoiceSpare(startupSessionCacheKey)
            End If
            usedInvoiceSpare = invoiceForm IsNot Nothing
            ' When spare mode is off, construction waits for the UI warm-up first.
            If invoiceForm Is Nothing Then
                If Not VelratoStartupPerformanceSwitches.InvoiceSpare Then
                    Await SilaInvoiceUiWarmup.EnsureCompletedAsync()
                End If
                ' Exit Try still runs the Finally block, so the pending key is released.
                If IsDisposed OrElse Disposing Then Exit Try
                If VelratoStartupPerformanceSwitches.InvoiceSpare AndAlso startupSessionCacheKey <> VelratoSessionContext.Current.CacheKey Then Exit Try
                invoiceForm = New FrmFatora
            End If
            ' The stopwatch is Nothing unless performance tracing is enabled.
            invoiceForm.TrackInvoiceOpening(invoiceStopwatch, usedInvoiceSpare)
            invoiceForm.Text = formTitle
            invoiceForm.FormType_Number = formTypeNumber
            ' Zero means the argument was not supplied, so the form keeps its own default.
            If selectedDocumentTypeSheet <> 0 Then invoiceForm.DocumentType_Sheet = selectedDocumentTypeSheet
            If selectedFatoraID <> 0 Then invoiceForm.SelectedFatoraID = selectedFatoraID

            If openInMainTab Then
                OpenFormInMainTab(invoiceForm, GetModuleInvoiceTabTitle(formTitle, selectedFatoraID), ownerForm, Nothing)
            Else
                ' Without an explicit owner, the main form becomes the owner.
                ShowWorkspaceAwareForm(invoiceForm, If(ownerForm, Me))
            End If
        Finally
            If invoicePendingKey IsNot Nothing Then
                PendingInvoiceOpens.Remove(invoicePendingKey)
            End If
            ' Runs on every path, including early exits and exceptions.
            QueueIdleInvoicePreparation()
        End Try
    End Sub
    ''' <summary>
    ''' Loads alert counts off the UI thread and updates the warning and notification buttons and
    ''' the workspace home.
    ''' </summary>
    Private Async Sub RefreshSystemAlertsBadgeAsync()
        ' The running flag stops overlapping refreshes, and the lost-link and ProgDr checks skip
        ' work when there is nothing valid to query.
        If SystemAlertsBadgeRefreshRunning Then Exit Sub
        If SilaCompanyLinkState.IsLost Then Exit Sub
        If IsNothing(ProgDr) Then Exit Sub
        _systemAlertsLastRefreshStartUtc = DateTime.UtcNow
        Dim startupSessionCacheKey As String = VelratoSessionContext.Current.CacheKey
        SystemAlertsBadgeRefreshRunning = True
        Try
            ' Task.Run keeps the query off the UI thread. The continuation resumes on the form's
            ' synchronization context, so the controls below can be touched.
            Dim alertDt As DataTable = Await Task.Run(Function() TelvaBexAlertCenterService.LoadBadgeCounts(0))
            ' The result is discarded if the form closed, the link dropped, the session changed,
            ' or no row came back.
            If IsDisposed OrElse SilaCompanyLinkState.IsLost OrElse startupSessionCacheKey <> VelratoSessionContext.Current.CacheKey OrElse alertDt Is Nothing OrElse alertDt.Rows.Count = 0 Then Exit Sub

            Dim warningCount As Integer = OBJ.ToDec(alertDt.Rows(0)("WarningCount"), Nothing)
            Dim notificationCount As Integer = OBJ.ToDec(alertDt.Rows(0)("NotificationCount"), Nothing)
            Dim criticalCount As Integer = OBJ.ToDec(alertDt.Rows(0)("CriticalCount"), Nothing)

            BtnWarning.Visible = warningCount > 0
            ' The notification button stays visible with empty text at zero, while the warning
            ' button shows only for a positive count.
            BtnNotification.Visible = True
            BtnNotification.Text = If(notificationCount > 0, notificationCount.ToString(Globalization.CultureInfo.InvariantCulture), String.Empty)
            ' With warningCount 3 and criticalCount 1, the base text gets " (3)" followed by the
            ' critical suffix ending in 1. Zero counts add nothing.
            BtnWarning.ToolTip = "تنبيهات النظام" & If(warningCount > 0, " (" & warningCount & ")", "") & If(criticalCount > 0, " - عالية الخطورة: " & criticalCount, "")
            BtnNotification.ToolTip = "الإشعارات" & If(notificationCount > 0, " (" & notificationCount & ")", "")
            If workspaceHome IsNot Nothing Then
                workspaceHome.SetAlertCounts(warningCount, notificationCount, criticalCount)
                RefreshWorkspaceUtilityState()
            End If
        Catch
            ' Buttons are hidden on failure only if the failure belongs to the current session.
            If startupSessionCacheKey = VelratoSessionContext.Current.CacheKey Then HideSystemAlertsButtons()
        Finally
            SystemAlertsBadgeRefreshRunning = False
        End Try
    End Sub

    ''' <summary>
    ''' Replaces any running religious runtime with a new one, then initializes it and attaches its
    ''' panels.
    ''' </summary>
    Friend Async Sub StartReligiousRuntime()
        Dim runtimeStartVersion As Integer
        If IsDisposed OrElse Disposing OrElse _shellDisplayState = SilaMainShellDisplayState.None Then Exit Sub
        StopReligiousRuntime()
        ' Each start bumps the version. A start that began later changes _religiousRuntimeVersion,
        ' so this run can tell it was superseded after its await.
        runtimeStartVersion = _religiousRuntimeVersion + 1
        _religiousRuntimeVersion = runtimeStartVersion
        Try
            Dim connectionString As String
            ' Falls back to an empty string when OBJ, its connection or its connection string is
            ' missing.
            connectionString = If(OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing, String.Empty, If(OBJ.SQLconn.ConnectionString, String.Empty).Trim())
            Dim runtime As New VelratoReligiousRuntimeService(Application.ProductName,
                                                           SilaBranchFallback.DeviceSettingsServerName,
                                                           DataBaseName,
                                                           connectionString,
                                                           Application.StartupPath,
                                                           Val(Convert.ToString(User)))
            ' Handlers are wired, and the runtime is stored in _religiousRuntime, before
            ' initialization is awaited.
            AddHandler runtime.SnapshotChanged, AddressOf ReligiousRuntimeSnapshotChanged
            AddHandler runtime.NotificationDue, AddressOf ReligiousRuntimeNotificationDue
            AddHandler runtime.DiagnosticChanged, AddressOf ReligiousRuntimeDiagnosticChanged
            _religiousRuntime = runtime
            ' The toast is created once and owned by the main form.
            If _religiousToast Is Nothing Then _religiousToast = New FrmVelratoReligiousToast() With {.Owner = Me}

            Await runtime.InitializeAsync()
            ' A stale or replaced runtime is disposed here rather than attached.
            If IsDisposed OrElse Disposing OrElse runtimeStartVersion <> _religiousRuntimeVersion OrElse _religiousRuntime IsNot runtime Then
                runtime.Dispose()
                Exit Sub
            End If

            Me.PromptForReligiousDeviceCity(runtime)

            AttachReligiousPanels(runtime)
            UpdateClassicReligiousPanelVisibility()
        Catch ex As Exception
            ' Failures are only traced, and the runtime is stopped.
            Trace.WriteLine("Religious runtime startup failed: " & ex.ToString())
            StopReligiousRuntime()
        End Try
    End Sub

    Private Async Sub Frm_Main_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Performs a badge refresh that was skipped while the window was minimized.
        If _systemAlertsRefreshSkippedWhileMinimized AndAlso WindowState <> FormWindowState.Minimized Then
            _systemAlertsRefreshSkippedWhileMinimized = False
            RefreshSystemAlertsBadgeAsync()
        End If
        If Not SilaCloudRuntime.IsOnline AndAlso Not MainActivatedCheckRunning Then
            Dim activationCacheKey As String = VelratoSessionContext.Current.CacheKey
            Try
                ' Early exits still pass through Finally, which leaves MainActivatedCheckRunning
                ' False.
                If OBJ.ToDec(User, Nothing) = 0 Then Exit Sub
                ' No session check is made within 60 seconds of the authenticated shell starting.
                If (DateTime.UtcNow - _authenticatedShellStartedUtc).TotalSeconds < 60 Then Exit Sub
                MainActivatedCheckRunning = True
                ' The user number is converted to Long and formatted with the invariant culture,
                ' so only a numeric value is placed in the query text.
                Dim userDt As DataTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync("SELECT EndSession FROM TblUser WHERE UserNo=" & CLng(OBJ.ToDec(User, Nothing)).ToString(Globalization.CultureInfo.InvariantCulture) & " ", 30, Nothing)
                If IsDisposed OrElse Disposing OrElse activationCacheKey <> VelratoSessionContext.Current.CacheKey OrElse userDt Is Nothing OrElse userDt.Rows.Count = 0 Then Exit Sub

                ' An EndSession value of 1 shows the warning and then ends the process
                ' immediately, bypassing normal form closing.
                If OBJ.ToDec(userDt.Rows(0)("EndSession"), Nothing) = 1 Then
                    XtraMessageBox.Show("انـتـهـت صـلاحيـة الجـلسـة يـرجي تـسـجـيـل الـدخـول مـرة أخري", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Process.GetCurrentProcess.Kill()
                    Exit Sub
                End If
            Catch ex As Exception
            Finally
                MainActivatedCheckRunning = False
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Shows a wait form until pending invoice approvals finish, then closes the main form.
    ''' </summary>
    Private Async Sub WaitForApprovalLedgerBeforeExitAsync()
        Dim connectionString As String = If(OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing, OBJ.SQLconn.ConnectionString, "")

        Try
            SplashScreenManager.ShowDefaultWaitForm("الخروج", "يجري اكتمال اعتماد الفواتير...")
            ' Without a connection string the wait is skipped and the form closes straight away.
            If connectionString <> "" Then Await VelratoInvoiceApprovalLedger.WaitPendingAsync(connectionString)
        Catch
        Finally
            ' Closing the splash is guarded separately, so a failure there does not stop the flag
            ' reset and Close call.
            Try
                SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try
            _approvalLedgerCloseWaiting = False
            If Not IsDisposed AndAlso Not Disposing Then Close()
        End Try
    End Sub

End Class
