' Builds spare invoice and sales-workspace forms in the background, opens the document forms (item
' jard, jard memo, esal receipts, journals, vouchers), keeps the system-alerts badge current, runs
' the exit sequence with its optional database backup, and drives the idle-logout, auto-backup,
' permission-check and ad timers. Spare building runs as a chain: QueueIdleInvoicePreparation
' starts a 1250 ms timer, each tick waits for a quiet UI and then hooks Application.Idle once, and
' PrepareInvoiceOnIdle builds one spare per pass and queues again. All spares belong to the
' session key held in _idleInvoicePreparationSession. TakeInvoiceSpare and TakeSalesWorkspaceSpare
' hand spares out only for that session, and DiscardIdleInvoicePreparation disposes everything
' when the session changes or the form is disposed.
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking2010.Views.Widget
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars.ToolbarForm
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTabbedMdi
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports DevExpress.XtraBars.Ribbon.ViewInfo
Imports System.Web
Imports Microsoft.VisualBasic.CompilerServices
Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Returns early unless a session is signed in and the form has a live handle. A timer is only
    ''' created when at least one spare is still wanted.
    ''' </summary>
    Private Sub QueueIdleInvoicePreparation()
        If Not AuthenticatedSessionInitialized OrElse IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then Return
        If Not VelratoStartupPerformanceSwitches.InvoiceSpare AndAlso Not VelratoStartupPerformanceSwitches.InvoiceWorkspaceSpare Then Return

        Dim sessionKey As String = VelratoSessionContext.Current.CacheKey
        ' A changed cache key means a new session, so spares built for the old one are disposed
        ' before the new key is recorded. A form from one session is never handed to another.
        If _idleInvoicePreparationSession <> sessionKey Then
            DiscardIdleInvoicePreparation()
            _idleInvoicePreparationSession = sessionKey
        End If

        ' An existing timer means a preparation is already pending. Returning here keeps one timer
        ' and one Tick handler at a time.
        If _idleInvoicePreparationTimer IsNot Nothing Then Return
        If Not NeedsInvoiceSpare() AndAlso Not NeedsSalesWorkspaceSpare() Then Return

        ' The tick builds nothing itself. It re-checks conditions each interval and keeps ticking
        ' until it finds the UI quiet.
        _idleInvoicePreparationTimer = New Timer With {.Interval = 1250}
        AddHandler _idleInvoicePreparationTimer.Tick, AddressOf IdleInvoicePreparationTick
        _idleInvoicePreparationTimer.Start()
    End Sub

    ''' <summary>
    ''' Becomes True again as soon as TakeInvoiceSpare clears _invoiceSpare, so one spare invoice is
    ''' kept ready after each take.
    ''' </summary>
    Private Function NeedsInvoiceSpare() As Boolean
        Return VelratoStartupPerformanceSwitches.InvoiceSpare AndAlso _invoiceSpare Is Nothing
    End Function

    ''' <summary>
    ''' The workspace spare is prepared at most once per session, because
    ''' _salesWorkspaceSparePrepared stays True after a build or a take. Only
    ''' DiscardIdleInvoicePreparation resets it. It also requires workspace mode and an enabled pay
    ''' button.
    ''' </summary>
    Private Function NeedsSalesWorkspaceSpare() As Boolean
        Return VelratoStartupPerformanceSwitches.InvoiceWorkspaceSpare AndAlso
               UseSilaWorkspace AndAlso
               Not _salesWorkspaceSparePrepared AndAlso
               BarFatoraPay.Enabled
    End Function

    Private Sub IdleInvoicePreparationTick(sender As Object, e As EventArgs)
        ' If the form is gone, the user signed out, or the session changed, the whole preparation
        ' is torn down, including this timer.
        If IsDisposed OrElse Disposing OrElse Not AuthenticatedSessionInitialized OrElse
           _idleInvoicePreparationSession <> VelratoSessionContext.Current.CacheKey Then
            DiscardIdleInvoicePreparation()
            Return
        End If

        ' A busy or hidden UI is not a reason to discard. The method returns with the timer still
        ' running, so the next tick tries again.
        If Not Visible OrElse WindowState = FormWindowState.Minimized OrElse PendingInvoiceOpens.Count > 0 Then
            Return
        End If

        ' The active top-level form is checked first, then the active MDI child, so an invoice is
        ' found whether it floats or sits in a tab.
        Dim currentInvoice = TryCast(Form.ActiveForm, FrmFatora)
        If currentInvoice Is Nothing Then
            currentInvoice = TryCast(ActiveMdiChild, FrmFatora)
        End If
        ' Building is deferred while the current invoice is still loading or is in item entry.
        If currentInvoice IsNot Nothing AndAlso
           (currentInvoice.HasPendingInvoiceInitialLoad() OrElse currentInvoice.IsItemEntryBusy) Then
            Return
        End If

        ' Any open modal dialog defers the build to a later tick.
        For Each openForm As Form In Application.OpenForms
            If openForm.Modal Then
                Return
            End If
        Next

        ' The timer is disposed before Idle is hooked, so exactly one build pass is scheduled.
        ' Application.Idle fires once the message queue is empty.
        StopIdleInvoicePreparationTimer()
        AddHandler Application.Idle, AddressOf PrepareInvoiceOnIdle
    End Sub

    Private Sub PrepareInvoiceOnIdle(sender As Object, e As EventArgs)
        ' Idle is raised again and again, so unhooking first makes this handler run once per hook.
        ' The checks below are repeated because state may have changed since the tick.
        RemoveHandler Application.Idle, AddressOf PrepareInvoiceOnIdle
        If IsDisposed OrElse Disposing OrElse Not AuthenticatedSessionInitialized OrElse Not Visible Then Return
        If _idleInvoicePreparationSession <> VelratoSessionContext.Current.CacheKey Then Return

        Try
            ' Each pass builds one spare, invoice first. Re-queuing starts the next pass. Example
            ' with both switches on and nothing built: pass one creates the FrmFatora; pass two,
            ' at least 1250 ms later, finds NeedsInvoiceSpare False and takes the workspace
            ' branch.
            If NeedsInvoiceSpare() Then
                _invoiceSpare = New FrmFatora
                QueueIdleInvoicePreparation()
            ElseIf NeedsSalesWorkspaceSpare() Then
                ' The flag is set before construction, so a failing constructor is not retried in
                ' this session. If a sales workspace is already open, no spare is built, but the
                ' flag still marks the work done.
                _salesWorkspaceSparePrepared = True
                Dim openSalesWorkspace As Form = Nothing
                If Not _workspaceNavigationService.TryGet(SalesModuleType, openSalesWorkspace) Then
                    _salesWorkspaceSpare = New FrmWorkspaceSales
                End If
            End If
        Catch exception As Exception
            ' Failures are swallowed after tracing only the exception type, so this idle work
            ' shows the user no error.
            Trace.WriteLine("Idle invoice preparation failed: " & exception.GetType.Name)
        End Try
    End Sub

    Private Sub StopIdleInvoicePreparationTimer()
        If _idleInvoicePreparationTimer Is Nothing Then Return
        ' The Tick handler is unhooked before disposal, and the field is cleared so a later queue
        ' call can create a fresh timer.
        RemoveHandler _idleInvoicePreparationTimer.Tick, AddressOf IdleInvoicePreparationTick
        _idleInvoicePreparationTimer.Dispose()
        _idleInvoicePreparationTimer = Nothing
    End Sub

    Private Sub DiscardIdleInvoicePreparation()
        StopIdleInvoicePreparationTimer()
        ' Removing an Idle handler that was never added is a no-op, so this is valid at any stage
        ' of the chain.
        RemoveHandler Application.Idle, AddressOf PrepareInvoiceOnIdle

        ' The fields are cleared before either form is disposed, so nothing that runs during
        ' Dispose can pick up a half-disposed spare. Clearing the session makes the next queue
        ' call record the current key again.
        Dim invoiceSpare = _invoiceSpare
        Dim workspaceSpare = _salesWorkspaceSpare
        _invoiceSpare = Nothing
        _salesWorkspaceSpare = Nothing
        _salesWorkspaceSparePrepared = False
        _idleInvoicePreparationSession = Nothing
        If invoiceSpare IsNot Nothing Then invoiceSpare.Dispose()
        If workspaceSpare IsNot Nothing Then workspaceSpare.Dispose()
    End Sub

    ''' <summary>
    ''' Spares that were never taken are disposed together with the main form.
    ''' </summary>
    Private Sub DisposeUnusedInvoicePreparation(sender As Object, e As EventArgs) Handles Me.Disposed
        DiscardIdleInvoicePreparation()
    End Sub

    Private Function TakeInvoiceSpare(sessionKey As String) As FrmFatora
        ' The caller passes the key of the session it opens for. A mismatch returns Nothing, and
        ' the caller builds its own form.
        If _idleInvoicePreparationSession <> sessionKey Then Return Nothing
        Dim invoice = _invoiceSpare
        ' Ownership passes to the caller: once the field is cleared, discarding no longer disposes
        ' this form. Clearing it also makes NeedsInvoiceSpare True, so the next queue call
        ' prepares a replacement.
        _invoiceSpare = Nothing
        If invoice IsNot Nothing Then invoice.SizeInvoiceWindowForOpen()
        Return invoice
    End Function

    Private Function TakeSalesWorkspaceSpare() As FrmWorkspaceSales
        ' Returns Nothing when the switch is off or the session changed. Otherwise the spare is
        ' returned, which may itself be Nothing.
        If Not VelratoStartupPerformanceSwitches.InvoiceWorkspaceSpare OrElse
           _idleInvoicePreparationSession <> VelratoSessionContext.Current.CacheKey Then
            Return Nothing
        End If
        Dim workspace = _salesWorkspaceSpare
        _salesWorkspaceSpare = Nothing
        ' Marked prepared even when no spare was held, so a take also stops later idle builds of
        ' the workspace spare for this session.
        _salesWorkspaceSparePrepared = True
        Return workspace
    End Function

    ''' <summary>
    ''' Opens a new item-jard form as type 7 with its numbering table. The sheet and record id are
    ''' applied only when nonzero, so zero leaves the form's own defaults. Without a main tab, the
    ''' form opens workspace-aware with the main form as the default owner.
    ''' </summary>
    Private Sub ShowItemJardFromMain(ByVal formTitle As String, Optional ByVal openInMainTab As Boolean = False, Optional ByVal selectedFatoraID As Long = 0, Optional ByVal selectedDocumentTypeSheet As Integer = 0, Optional ByVal ownerForm As System.Windows.Forms.Form = Nothing)
        Dim frm As New FrmItemJard
        frm.Text = formTitle
        frm.FormType_Number = 7
        frm.TblFatoraNo = "TblFatoraJardNo"
        If selectedDocumentTypeSheet <> 0 Then frm.DocumentType_Sheet = selectedDocumentTypeSheet
        If selectedFatoraID <> 0 Then frm.SelectedFatoraID = selectedFatoraID
        If openInMainTab Then
            OpenFormInMainTab(frm, GetModuleInvoiceTabTitle(formTitle, selectedFatoraID), ownerForm, Nothing)
        Else
            ShowWorkspaceAwareForm(frm, If(ownerForm, Me))
        End If
    End Sub

    Private Sub ShowItemJardMemoFromMain(ByVal formTitle As String, Optional ByVal openInMainTab As Boolean = False, Optional ByVal selectedFatoraID As Long = 0, Optional ByVal selectedDocumentTypeSheet As Integer = 0, Optional ByVal ownerForm As System.Windows.Forms.Form = Nothing)
        ' When no record id is given, an already open new memo (type 24, id 0) is brought forward
        ' instead of opening a second one. A memo opened on a record id always gets a new form.
        If selectedFatoraID = 0 Then
            For Each openForm As Form In My.Application.OpenForms
                Dim activeInvoice = TryCast(openForm, FrmItemJardMemo)
                If activeInvoice IsNot Nothing AndAlso activeInvoice.FormType_Number = 24 AndAlso
                   activeInvoice.SelectedFatoraID = 0 Then
                    ' In workspace mode with an owner, the memo is activated as a floating
                    ' workspace form; otherwise it is maximized.
                    If UseSilaWorkspace AndAlso ownerForm IsNot Nothing Then
                        ActivateWorkspaceFloatingForm(activeInvoice)
                    Else
                        activeInvoice.WindowState = FormWindowState.Maximized
                    End If
                    activeInvoice.Activate()
                    Return
                End If
            Next
        End If
        Try
            ' A failed warm-up is ignored, and the memo form still opens.
            VelratoInvoiceStartupCache.WarmUpCoreInvoiceData()
        Catch
        End Try
        Dim frm As New FrmItemJardMemo
        frm.Text = formTitle
        frm.FormType_Number = 24
        frm.TblFatoraNo = "TblFatoraJardMemoNo"
        If selectedDocumentTypeSheet <> 0 Then frm.DocumentType_Sheet = selectedDocumentTypeSheet
        If selectedFatoraID <> 0 Then frm.SelectedFatoraID = selectedFatoraID
        If openInMainTab Then
            OpenFormInMainTab(frm, GetModuleInvoiceTabTitle(formTitle, selectedFatoraID), ownerForm, Nothing)
        Else
            ShowWorkspaceAwareForm(frm, If(ownerForm, Me))
        End If
    End Sub

    Private Sub ShowEsalFromMain(ByVal formTypeNumber As Integer, ByVal formTitle As String, Optional ByVal openInMainTab As Boolean = False, Optional ByVal selectedEsalID As Long = 0, Optional ByVal selectedDocumentTypeSheet As Integer = 0, Optional ByVal ownerForm As System.Windows.Forms.Form = Nothing)
        ' For a new receipt, ActivateOpenEsal may focus an already open one, which ends the call.
        ' A receipt with an id always opens a new form.
        If selectedEsalID = 0 AndAlso ActivateOpenEsal(formTypeNumber, formTitle, ownerForm) Then Return
        Dim frm As New FrmEsal
        frm.Text = formTitle
        frm.FormType_Number = formTypeNumber
        If selectedDocumentTypeSheet <> 0 Then frm.DocumentType_Sheet = selectedDocumentTypeSheet
        If selectedEsalID <> 0 Then frm.SelectedEsalID = selectedEsalID
        If openInMainTab Then
            OpenFormInMainTab(frm, GetModuleEsalTabTitle(formTitle, selectedEsalID), ownerForm, Nothing)
        Else
            ShowWorkspaceAwareForm(frm, If(ownerForm, Me))
        End If
    End Sub

    Friend Sub OpenAccountTransactionReceipt(ownerForm As Form, sheetId As Long, esalId As Long)
        ' Nonpositive ids are ignored. The form type comes from the sheet's base document type.
        ' The Long sheet id is narrowed with CInt, which throws OverflowException above
        ' Int32.MaxValue.
        If sheetId <= 0 OrElse esalId <= 0 Then Return
        Dim formTypeNumber As Integer = GetBaseDocumentTypeFromSheet(CInt(sheetId), 0)
        ShowEsalFromMain(formTypeNumber, GetEsalTitleByDocumentType(formTypeNumber), False, esalId, CInt(sheetId), ownerForm)
    End Sub

    Friend Sub OpenAccountTransactionJournal(ownerForm As Form, sheetId As Long, qaidId As Long)
        ' Opens the general journal (type 11) directly on the given entry. Nonpositive ids do
        ' nothing.
        If sheetId <= 0 OrElse qaidId <= 0 Then Return
        Dim frm As New FrmQaidMaly() With {.FormType_Number = 11, .DocumentType_Sheet = CInt(sheetId), .SelectedQaidID = qaidId}
        ShowWorkspaceAwareForm(frm, If(ownerForm, Me))
    End Sub

    Friend Sub OpenFinancialVoucher(ownerForm As Form, sheetId As Long, financialTxnId As Long, Optional presetTreeId As Long = 0, Optional presetTreeName As String = "")
        ' Only the permission and licence check gates this form; the ids pass through unchecked. A
        ' Nothing preset name becomes an empty string.
        If Not PermissionLicenseAllowed("BarFinancialTxn", True) Then Return
        Dim frm As New FrmFinancialVoucher() With {.DocumentType_Sheet = sheetId, .SelectedFinancialTxnID = financialTxnId,
                                                   .PresetMainAccountID = presetTreeId, .PresetMainAccountName = If(presetTreeName, "")}
        ShowWorkspaceAwareForm(frm, If(ownerForm, Me))
    End Sub

    ''' <summary>
    ''' Opens the journal as type 11 in adjustment mode, with taswyaType choosing the adjustment
    ''' kind.
    ''' </summary>
    Private Sub OpenQaidTaswyaFromMain(ByVal taswyaType As String, ByVal formTitle As String, Optional ByVal openInMainTab As Boolean = False, Optional ByVal ownerForm As System.Windows.Forms.Form = Nothing)
        Dim frm As New FrmQaidMaly
        frm.BarQaidTaswya = True
        frm.BarQaidTaswya_Type = taswyaType
        frm.FormType_Number = 11
        If openInMainTab Then
            OpenFormInMainTab(frm, formTitle, ownerForm, Nothing)
        Else
            ShowWorkspaceAwareForm(frm, If(ownerForm, Me))
        End If
    End Sub

    ''' <summary>
    ''' Reschedules the badge timer and refreshes now unless a refresh started recently. Example: if
    ''' the last refresh started 40 seconds ago, only the timer restarts; at 90 seconds, a refresh
    ''' also runs. The timer is created once and reused.
    ''' </summary>
    Private Sub ScheduleSystemAlertsBadgeRefresh()
        Try
            If IsNothing(ProgDr) Then Exit Sub

            If SystemAlertsRefreshTimer Is Nothing Then
                SystemAlertsRefreshTimer = New Timer
                AddHandler SystemAlertsRefreshTimer.Tick, AddressOf SystemAlertsRefreshTimer_Tick
            End If

            ' Stopping before Start restarts the countdown on each call, so repeated calls push
            ' the next tick out.
            SystemAlertsRefreshTimer.Stop()
            Dim intervalMs As Integer = 300000   ' 5 min
            Try
                ' Online sessions, or connections where desk slimming is cached on, poll every 15
                ' minutes instead of 5. If that check throws, the 5-minute interval stays.
                If SilaCloudRuntime.IsOnline OrElse
                       (OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing AndAlso
                        VelratoServiceJobClient.DeskSlimmingCachedOn(OBJ.SQLconn.ConnectionString)) Then
                    intervalMs = 900000   ' 15 min
                End If
            Catch
            End Try
            SystemAlertsRefreshTimer.Interval = intervalMs
            SystemAlertsRefreshTimer.Start()
            If DateTime.UtcNow - _systemAlertsLastRefreshStartUtc < TimeSpan.FromSeconds(60) Then
                Exit Sub
            End If
            RefreshSystemAlertsBadgeAsync()
        Catch
            ' Any failure while scheduling hides the alert buttons and clears the workspace
            ' counts.
            HideSystemAlertsButtons()
        End Try
    End Sub

    Private Sub SystemAlertsRefreshTimer_Tick(sender As Object, e As EventArgs)
        Dim connKey As String = ""
        If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then
            ' Concatenating with an empty string turns a Nothing connection string into an empty
            ' one before Trim.
            connKey = (OBJ.SQLconn.ConnectionString & "").Trim()
        End If
        ' A minimized window on a connection with desk slimming cached on skips this tick and only
        ' records the skip in _systemAlertsRefreshSkippedWhileMinimized.
        If WindowState = FormWindowState.Minimized AndAlso connKey <> "" AndAlso
           VelratoServiceJobClient.DeskSlimmingCachedOn(connKey) Then
            _systemAlertsRefreshSkippedWhileMinimized = True
            Exit Sub
        End If
        RefreshSystemAlertsBadgeAsync()
    End Sub

    Private Sub HideSystemAlertsButtons()
        ' Clears the warning button, the notification text and the workspace counts. Errors are
        ' swallowed.
        Try
            BtnWarning.Visible = False
            BtnNotification.Text = String.Empty
            If workspaceHome IsNot Nothing Then
                workspaceHome.ClearAlertCounts()
                RefreshWorkspaceUtilityState()
            End If
        Catch
        End Try
    End Sub

    Private Sub ShowSystemAlertsCenter(initialKind As String)
        ' Only one alerts center is kept. An open one is switched to the requested kind,
        ' maximized, and brought to the front by toggling TopMost before it is activated.
        For Each openForm As Form In My.Application.OpenForms
            Dim center = TryCast(openForm, FrmSystemAlertsCenter)
            If center IsNot Nothing Then
                center.ApplyExternalAlertKind(initialKind)
                center.WindowState = FormWindowState.Maximized
                center.TopMost = True
                center.TopMost = False
                center.Activate()
                Exit Sub
            End If
        Next

        ' The kind is set before the form is shown. CheckServiceExistanceOnClose runs when the
        ' form closes.
        Dim frmAlerts As New FrmSystemAlertsCenter
        frmAlerts.InitialAlertKind = initialKind
        AddHandler frmAlerts.FormClosed, AddressOf CheckServiceExistanceOnClose
        ShowWorkspaceAwareForm(frmAlerts, Me)
    End Sub

    Private Sub BtnNotification_Click(sender As Object, e As EventArgs) Handles BtnNotification.Click
        ShowSystemAlertsCenter("Notification")
    End Sub

    Private Sub BtnWarning_Click(sender As Object, e As EventArgs) Handles BtnWarning.Click
        ShowSystemAlertsCenter("Warning")
    End Sub

    Private Function ApprovalLedgerHasPending() As Boolean
        ' Any error, or a missing connection, counts as nothing pending, so a failing ledger check
        ' does not hold up the exit.
        Try
            Return OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing AndAlso
                OBJ.SQLconn.ConnectionString <> "" AndAlso
                VelratoInvoiceApprovalLedger.PendingCount(OBJ.SQLconn.ConnectionString) > 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The optional AutoClose parameter lets the timers call this directly, with Nothing for sender
    ''' and e. The order matters: resident interception, the signed-in check, the ALT_F4 block, the
    ''' approval-ledger wait, the open-shift prompt, saving the theme, and then the backup prompt or
    ''' an automatic exit.
    ''' </summary>
    Private Sub FrmMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs, Optional AutoClose As Boolean = False) Handles Me.FormClosing
        ' On the main server, a pending resident automatic exit turns a user close into an
        ' automatic one.
        If My.Settings.IsMainServer Then AutoClose = AutoClose OrElse residentAutomaticExit
        If InterceptResidentClose(e, AutoClose) Then Exit Sub
        ' No one is signed in (the licence was refused, or the user logged out): there is no
        ' user's exit to ask about, so the close goes on and the program can end.
        If Not AuthenticatedSessionInitialized Then Exit Sub
        Try
            If ALT_F4 = True Then
                e.Cancel = True
                Exit Sub
            End If
            ' With approvals pending, the close is cancelled and an async wait starts.
            ' _approvalLedgerCloseWaiting keeps a later close from starting a second wait. A
            ' direct call with e Nothing skips this check.
            If e IsNot Nothing AndAlso Not _approvalLedgerCloseWaiting AndAlso ApprovalLedgerHasPending() Then
                e.Cancel = True
                _approvalLedgerCloseWaiting = True
                WaitForApprovalLedgerBeforeExitAsync()
                Exit Sub
            End If
            ' ShiftExitPromptHandled skips the prompt once it has been answered. Declining the
            ' shift confirmation cancels the close.
            If Not ShiftExitPromptHandled AndAlso Not ConfirmOpenShiftBeforeExit("إغلاق النظام", False) Then
                If e IsNot Nothing Then e.Cancel = True
                Exit Sub
            End If
            RunExitStep("theme",
                Sub()
                    ' Writes skin and palette to TblUser only for a nonzero user, doubling single
                    ' quotes inside the values. An empty palette name is stored as Default.
                    If OBJ.ToDec(User, Nothing) <> 0 Then
                        Dim SkinName As String = UserLookAndFeel.Default.SkinName
                        Dim PalleteName As String = UserLookAndFeel.Default.ActiveSvgPaletteName
                        If PalleteName = "" Then PalleteName = "Default"
                        OBJ.SqlCommand("UPDATE TblUser SET SkinName=N'" & (SkinName & "").Replace("'", "''") & "' WHERE UserNo=" & CInt(User) & "", False)
                        OBJ.SqlCommand("UPDATE TblUser SET PaletteName=N'" & (PalleteName & "").Replace("'", "''") & "' WHERE UserNo=" & CInt(User) & "", False)
                    End If
                    SaveUserTheme(User)
                End Sub)
            ' The backup prompt appears only for a manual close while offline. Button3 makes
            ' Cancel the default answer.
            If AutoClose = False AndAlso Not SilaCloudRuntime.IsOnline Then
                Dim msg, title As String
                Dim response As DialogResult
                msg = "هل تـريـد أخـذ نـسـخـة إحـتـياطـية قـبـل الـخـروج ؟"   ' Define message.
                title = "تأكيد الـنـسـخ الإحـتـياطـي"    ' Define title.
                ' Display message.
                response = XtraMessageBox.Show(msg, title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3)
                If response = DialogResult.Cancel Then   ' User chose Cancel.
                    e.Cancel = True
                ElseIf response = DialogResult.No Then       ' User chose No.
                    ' No: the logout is logged, the window is hidden except on the main server,
                    ' the gated automatic backup runs, and the process exits.
                    RunExitStep("history",
                        Sub()
                            SetUserHistory(0, 0, "تسجيل الخروج", "تسجيل خروج للنظام باسم مستخدم: [ " & UserCaption & " ]  عند الساعة: " & Now & " ")
                        End Sub)
                    If Not My.Settings.IsMainServer Then Me.Hide()
                    RunExitStep("backup", Sub()
                                              ' The exit backup is skipped when the gate or the
                                              ' disabled setting says so, or when this device does
                                              ' not own backups.
                                              If SilaMainDeviceExitBackupGate.SkipExitBackup() OrElse VelratoBackupFolderService.IsAutomaticBackupDisabled() Then
                                                  Exit Sub
                                              End If
                                              If Not VelratoBackupFolderService.IsBackupOwnerDevice Then
                                                  Trace.WriteLine("SILA_AUTOMATIC_BACKUP SKIPPED_NOT_OWNER_DEVICE")
                                                  Exit Sub
                                              End If
                                              DB_BackUp()
                                          End Sub)
                    CompleteLegacyProcessExit()
                ElseIf response = DialogResult.Yes Then      ' User chose Yes.
                    ' A DATA folder under the startup path marks a device that can take a backup;
                    ' without it the user is told and the close is cancelled.
                    If Directory.Exists(Application.StartupPath & "\DATA") = False Then
                        XtraMessageBox.Show("عـذراً... لايمكن اخذ نسخـة احتياطية لـقاعدة البيانات من الأجـهـزة الـفـرعـيـة", "النسخ الإحتياطي", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        e.Cancel = True
                        Exit Sub
                    End If
                    Dim BackUpSql As New SaveFileDialog
                    ' The default file name is the database name followed by a timestamp with a
                    ' 12-hour hh field.
                    BackUpSql.FileName = DataBaseName & "_" & Format(Now, "yyyy-MM-dd_hh.mm.ss").ToString & ".bak"
                    BackUpSql.OverwritePrompt = False
                    BackUpSql.Filter = "SQL Backup File|*.bak"
                    BackUpSql.Title = "نسخ قاعدة البيانات"
                    If BackUpSql.ShowDialog = DialogResult.Cancel Then
                        e.Cancel = True
                        Exit Sub
                    End If
                    ' OverwritePrompt is off, so an existing file is caught here and the close is
                    ' cancelled instead of overwriting it.
                    If File.Exists(BackUpSql.FileName) = True Then
                        XtraMessageBox.Show("الـمـلـف مـوجـود مسـبـقـاً, يـجـب تـغيـيـر الاسـم", "النسخ الإحتياطي", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        e.Cancel = True
                        Exit Sub
                    End If
                    ' Without an access port, credentials are passed only when name_sa is set.
                    ' With a port, the port and credentials are both passed.
                    If AccessPort = "" Then
                        If VelratoConnectionSettings.name_sa <> "" Then
                            ERR = OBJ.BackupDataBase(ServerName, DataBaseName, UserID, UserPassword, BackUpSql.FileName)
                        Else
                            ERR = OBJ.BackupDataBase(ServerName, DataBaseName, BackUpSql.FileName)
                        End If
                    Else
                        ERR = OBJ.BackupDataBase(ServerName, AccessPort, DataBaseName, UserID, UserPassword, BackUpSql.FileName)
                    End If
                    ' Any ERR other than the exact success text counts as failure and keeps the
                    ' program open.
                    If ERR <> "تمت عملية النسخ الإحتياطي بنجاح" Then
                        XtraMessageBox.Show(ERR & "", "النسخ الإحتياطي", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        e.Cancel = True
                        Exit Sub
                    End If
                    RunExitStep("history",
                        Sub()
                            SetUserHistory(0, 0, "تسجيل الخروج", "تسجيل خروج من النظام باسم مستخدم: [ " & UserCaption & " ]  عند الساعة: " & Now & " ")
                        End Sub)
                    CompleteLegacyProcessExit()
                End If
            Else
                ' Automatic closes and online sessions skip every prompt: they log the logout and
                ' exit.
                RunExitStep("history",
                    Sub()
                        SetUserHistory(0, 0, "تسجيل الخروج", "تسجيل خروج من النظام باسم مستخدم: [ " & UserCaption & " ]  تلقـــــائيـاً  عند الساعة: " & Now & " ")
                    End Sub)
                CompleteLegacyProcessExit()
            End If
        Catch ex As Exception
            ' The error is logged to a file. In resident mode the close is cancelled and
            ' residentExitRequested is cleared, so services keep running and the user can retry.
            ' Otherwise the process is killed outright.
            Dim logPath = WriteExitLog("close", ex)
            If ResidentModeActive Then
                If e IsNot Nothing Then e.Cancel = True
                residentExitRequested = False
                Trace.WriteLine("Resident final exit cancelled after error: " & ex.GetType.Name)
                DevExpress.XtraEditors.XtraMessageBox.Show("لم يكتمل الخروج، فبقيت خدمات سيلا تعمل كما هي ولم يتوقف شيء منها." & vbCrLf & "اختر «الخروج النهائي» مرة أخرى. سبب التوقف محفوظ في: " & logPath, "الخروج النهائي")
            Else
                Process.GetCurrentProcess().Kill()
            End If
        End Try
    End Sub

    Private WithEvents IdleLogoutTimer As Timer

    Private Sub StartIdleLogoutWatch()
        ' The timer runs only when the user's configured minutes are above zero; zero or negative
        ' disables idle logout.
        IdleLogoutTimer.Enabled = VelratoIdleLogout.ConfiguredMinutes(UserDr) > 0
    End Sub

    Private Sub IdleLogoutTimer_Tick(sender As Object, e As EventArgs) Handles IdleLogoutTimer.Tick
        If VelratoIdleLogout.ShouldLogout(UserDr) Then PerformIdleLogout()
    End Sub

    ''' <summary>Closes every other open form and re-runs the startup flow, as a fresh login.</summary>
    Friend Sub PerformIdleLogout()
        ' The timer is disabled first, so no second logout fires while forms are closing.
        IdleLogoutTimer.Enabled = False
        VelratoReadOnlyDataLoader.ClearSessionCache()
        SetUserHistory(0, 0, "تسجيل الخروج", "خروج تلقائي لعدم الاستعمال باسم مستخدم: [ " & UserCaption & " ]  عند الساعة: " & Now & " ")
        Try
            ' ToList copies the collection, because closing forms changes Application.OpenForms
            ' during the loop. The main form and the company chooser stay open.
            For Each OpenForm As Form In Application.OpenForms.Cast(Of Form).ToList
                If OpenForm IsNot Me AndAlso OpenForm IsNot My.Forms.m_FrmChoseCombany Then OpenForm.Close()
            Next
        Catch
        End Try
        ' The reset makes the next exit ask about the open shift again.
        ShiftExitPromptHandled = False
        VelratoStartupCoordinator.Reauthenticate(Me)
    End Sub

    Private Sub CloseTimer_Tick(sender As Object, e As EventArgs) Handles CloseTimer.Tick
        ' The main server goes through the resident final exit. Other devices call FormClosing
        ' directly with AutoClose True, which skips every prompt.
        If My.Settings.IsMainServer Then
            RequestResidentFinalExit(True)
        Else
            FrmMain_FormClosing(Nothing, Nothing, True)
        End If
    End Sub

    Private Sub AutoBackUpTimer_Tick(sender As Object, e As EventArgs) Handles AutoBackUpTimer.Tick
        ' AutoBackupRunning blocks a second tick from starting a backup while one runs. Finally
        ' clears it even when DB_BackUp throws.
        If AutoBackupRunning OrElse SilaMainDeviceBackupGate.ServiceBacksUpThisCompany() OrElse VelratoBackupFolderService.IsAutomaticBackupDisabled() Then Exit Sub
        If Not VelratoBackupFolderService.IsBackupOwnerDevice Then
            Trace.WriteLine("SILA_AUTOMATIC_BACKUP SKIPPED_NOT_OWNER_DEVICE")
            Exit Sub
        End If
        Try
            AutoBackupRunning = True
            DB_BackUp()
        Finally
            AutoBackupRunning = False
        End Try
    End Sub

    ''' <summary>The alerts behind the warning and notification buttons are read again.</summary>
    Private Sub WarningTimer_Tick(sender As Object, e As EventArgs) Handles WarningTimer.Tick
        RefreshSystemAlertsBadgeAsync()
    End Sub

    Private Sub Timer_CheckPermissionUpdate_Tick(sender As Object, e As EventArgs) Handles Timer_CheckPermissionUpdate.Tick
        ' The IsBusy check keeps one check running at a time. Ticks that arrive during a check are
        ' dropped.
        If Not Background_checkPermissionUpdate.IsBusy Then Background_checkPermissionUpdate.RunWorkerAsync()
    End Sub

    Private Sub Background_checkPermissionUpdate_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Background_checkPermissionUpdate.DoWork
        ' Runs on the worker thread. The result is read in RunWorkerCompleted on the UI thread.
        e.Result = SilaActivationRuntime.CheckPermissionUpdate()
    End Sub

    ''' <summary>Modules changed on the activation server reach the open session's ribbon and workspace as at sign-in.</summary>
    Private Sub Background_checkPermissionUpdate_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Background_checkPermissionUpdate.RunWorkerCompleted
        ' An error or an unexpected result type yields Nothing, so nothing changes. Roles are
        ' reapplied only when modules changed and the form still exists.
        Dim result = If(e.Error Is Nothing, TryCast(e.Result, SilaLicenseRefreshResult), Nothing)
        If result IsNot Nothing AndAlso result.ModuleChanged AndAlso Not IsDisposed Then SetUserRole(CLng(OBJ.ToDec(User)))
    End Sub

    ''' <summary>
    ''' In-memory record of the day ads were last counted and how many were shown that day. It
    ''' resets on restart.
    ''' </summary>
    Private _adShownOn As Date
    Private _adShownCount As Integer

    Private Sub Timer_CheckAd_Tick(sender As Object, e As EventArgs) Handles Timer_CheckAd.Tick
        ' Same single-run guard as the permission check.
        If Not BackgroundWorker_AdManager.IsBusy Then BackgroundWorker_AdManager.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' The online server's active ad, kept on this device (the kept one goes when the server has
    ''' none); where the server can't be reached, the ad kept before.
    ''' </summary>
    Private Sub BackgroundWorker_AdManager_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker_AdManager.DoWork
        ' Uses the open online connection, or tries to open one. A Nothing connection makes the
        ' null-conditional comparison not True, so Openserver is tried.
        If DorteNex.Sec_Ref.OnlineServerConn?.State = ConnectionState.Open OrElse DorteNex.Sec_Ref.Openserver(ServerConnectionString) Then
            Dim ad = AdRepository.GetActiveAd()
            If ad Is Nothing Then AdStorageHelper.DeleteCachedAd() Else AdStorageHelper.SaveAdToLocal(ad)
            e.Result = ad
        Else
            e.Result = AdStorageHelper.LoadAdFromLocal()
        End If
    End Sub

    ''' <summary>
    ''' An active ad is shown from its StartDay to its EndDay (without one, for ActiveDays days), at
    ''' most ShowPerDay times a day: "image ads" (with their picture) in the image window, the
    ''' others as a notification.
    ''' </summary>
    Private Sub BackgroundWorker_AdManager_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker_AdManager.RunWorkerCompleted
        Dim ad = If(e.Error Is Nothing, TryCast(e.Result, AdInfo), Nothing)
        If ad Is Nothing OrElse Not ad.Active OrElse IsDisposed Then Return
        ' The last day is EndDay when set. Otherwise it is StartDay plus ActiveDays minus one.
        ' Failing both, there is no end. Example: start on day 1 with ActiveDays 3 gives a last
        ' day of day 3, so days 1 to 3 qualify. A missing StartDay defaults to Date.MinValue and
        ' never blocks the start check.
        Dim lastDay As Date = If(ad.EndDay, If(ad.StartDay.HasValue AndAlso ad.ActiveDays > 0, ad.StartDay.Value.AddDays(ad.ActiveDays - 1), Date.MaxValue))
        If ad.StartDay.GetValueOrDefault().Date > Today OrElse lastDay.Date < Today Then Return
        ' The counter restarts whenever the day changes.
        If _adShownOn <> Today Then _adShownCount = 0
        _adShownOn = Today
        Dim isImage = String.Equals(ad.AdType, "image ads", StringComparison.OrdinalIgnoreCase)
        ' With ShowPerDay 2, a third completion on the same day returns here, and ShowPerDay 0
        ' never shows the ad. An image ad with no picture is skipped without being counted.
        If _adShownCount >= ad.ShowPerDay OrElse (isImage AndAlso ad.AdImage Is Nothing) Then Return
        _adShownCount += 1
        If isImage Then
            ' Both ad windows are shown modeless with no owner.
            Call New frmAdImage(ad).Show()
        Else
            Call New frmAdNotification(ad).Show()
        End If
    End Sub

End Class
