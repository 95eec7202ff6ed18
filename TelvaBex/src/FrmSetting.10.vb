' Backs several panels of the settings form: exporting and monitoring the performance trace,
' switching the cashier agent on or off, building the Store tab and the web settings tab, and
' showing an offline status line. Private fields carry state between handlers:
' _cashierAgentLoading and _cashierAgentBusy gate the agent toggle, storeSettingsAdded and
' storeTabAllowedCached make Store work run once, and _silaWebSettingsTab holds the single web
' tab. The Shown handler subscribes to VelratoPrivateFeatures.Changed and FormClosed unsubscribes,
' so eligibility changes are only applied while the form is open.
Imports System.IO
Imports System.Linq
Imports System.Net.Http
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports DevExpress.Data.Helpers
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.XtraTab
Imports Microsoft.Web.WebView2.WinForms
Imports TelvaBex.WhatsApp
Imports TelvaBex.Telegram
Imports System.Web.UI
Imports TelvaBex.MailConfig
Imports ExcelDataReader
Imports DevExpress.XtraSpreadsheet.Native
Imports TelvaBex.GoogleMapLocationPicker
Imports System.Security.Cryptography
Imports System.Data.SqlClient


Partial Public Class FrmSetting
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnPerfExport_Click(sender As Object, e As EventArgs) Handles BtnPerfExport.Click
        Dim files As List(Of String) = SilaWorkspacePerformanceTrace.ExportForSupportWithScreenshots()
        ' The export list puts the log first and any screenshots after it, so an empty list leaves
        ' logPath Nothing.
        Dim logPath As String = If(files.Count > 0, files(0), Nothing)
        ' A missing or zero-length log counts as no recording; the user is told to start recording
        ' and the export stops here.
        If String.IsNullOrEmpty(logPath) OrElse Not System.IO.File.Exists(logPath) OrElse New System.IO.FileInfo(logPath).Length = 0L Then
            XtraMessageBox.Show("لا يوجد سجل أداء على هذا الجهاز بعد. اضغط «ابدأ التسجيل» ثم أعد الخطوات البطيئة.", "سجل الأداء", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' The support entry point follows the current main shell mode: Workspace mode gets
        ' WorkspaceSettings, any other mode gets Settings.
        Dim entryPoint As ZaldaTorEntryPoint = If(VelratoMainShellModeResolver.Resolve() = SilaMainShellMode.Workspace,
                                                     ZaldaTorEntryPoint.WorkspaceSettings,
                                                     ZaldaTorEntryPoint.Settings)
        Dim opened As Boolean = False
        Try
            Dim errorCount As Integer = SilaWorkspacePerformanceTrace.CountRecordedErrors(logPath)
            ' Every file after the log is a screenshot, e.g. three exported files give one log and
            ' two screenshots.
            Dim screenshotCount As Integer = files.Count - 1
            Dim summary As String = "سجل أداء + " & errorCount.ToString() & " أخطاء مسجلة"
            If screenshotCount > 0 Then
                summary = summary & " و " & screenshotCount.ToString() & " لقطة شاشة"
            End If
            ' Open reports whether the request opened; an exception is treated the same as False
            ' so the fallback below still runs.
            opened = ZaldaTorRuntime.Open(Me, entryPoint, files, "سجل أداء وأخطاء مسجلة", summary)
        Catch ex As Exception
            opened = False
        End Try
        ' Fallback: show the log in Explorer and copy its summary to the clipboard, each in its
        ' own Try so one failing does not skip the other or the final message.
        If Not opened Then
            Try
                Process.Start("explorer.exe", "/select,""" & logPath & """")
            Catch ex As Exception
            End Try
            Try
                Clipboard.SetText(SilaWorkspacePerformanceTrace.BuildSupportSummary(logPath))
            Catch ex As Exception
            End Try
            XtraMessageBox.Show("تعذر فتح طلب الدعم. حُفظ سجل الأداء في الملف الظاهر، ونُسخ ملخصه؛ أرسلهما إلى دعم سيلا.", "سجل الأداء", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub PerformanceStatusTimer_Tick(sender As Object, e As EventArgs) Handles PerformanceStatusTimer.Tick
        ' The timer only refreshes while the form is alive and the Maintenance page is visible, so
        ' hidden pages cost nothing.
        If Not IsDisposed AndAlso XtraTabPageMaintenance.Visible Then
            RefreshPerformanceStatus()
        End If
    End Sub

    Private Sub RefreshPerformanceStatus()
        Dim untilUtc As DateTime? = VelratoWorkspacePerformanceOptions.RecordingUntilUtc
        ' Recording is active only while the stored end time lies in the future; a past or missing
        ' value means not recording.
        If untilUtc.HasValue AndAlso untilUtc.Value > DateTime.UtcNow Then
            ' Size is shown in whole kilobytes by integer division, e.g. 5000 bytes shows as 4.
            LabelPerfStatus.Text = "يسجّل حتى " & untilUtc.Value.ToLocalTime().ToString("HH:mm") &
                " · " & (SilaWorkspacePerformanceTrace.CurrentLogBytes() \ 1024L).ToString("N0") &
                " ك.ب · " & SilaWorkspacePerformanceTrace.RecordedErrorCount.ToString() &
                " أخطاء · " & SilaWorkspacePerformanceTrace.ScreenshotCount().ToString() &
                " لقطات"
            TogglePerfScreenshots.IsOn = VelratoWorkspacePerformanceOptions.CaptureScreenshots
            ' While recording, the screenshot switch mirrors the saved option and is locked so it
            ' cannot change mid-recording.
            TogglePerfScreenshots.Enabled = False
            Return
        End If
        LabelPerfStatus.Text = "لا يسجّل"
        TogglePerfScreenshots.Enabled = True
    End Sub

    Private Sub RefreshCashierAgentStatus()
        ' The loading flag makes CashierAgentToggle_Toggled ignore the IsOn change made here;
        ' Finally clears it even if the status calls throw.
        _cashierAgentLoading = True
        Try
            CashierAgentToggle.IsOn = SilaCashierAgentHost.IsInstalled()
            CashierAgentStatusLabel.Text = SilaCashierAgentHost.SettingsStatusText()
        Finally
            _cashierAgentLoading = False
        End Try
    End Sub

    Private Sub BarcodeReaderImagePath_KeyDown(sender As Object, e As KeyEventArgs) Handles BarcodeReaderImagePath.KeyDown
        ' Pressing Delete in the path box clears the chosen barcode reader image.
        If e.KeyValue = Keys.Delete Then
            BarcodeReaderImagePath.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Turn the cashier agent on or off for the current Windows user.
    ''' Runs the shared install/uninstall off the UI thread.
    ''' </summary>
    Private Async Sub CashierAgentToggle_Toggled(sender As Object, e As EventArgs) _
        Handles CashierAgentToggle.Toggled
        ' Programmatic sync during refresh is not a user action.
        If _cashierAgentLoading OrElse _cashierAgentBusy Then Return
        ' Availability gate.
        If Not VelratoPrivateFeatures.IsEligible() Then Return
        ' Ignore automatic/programmatic toggle events. Only the customer's
        ' click may install or remove the background agent.
        If Not CashierAgentToggle.ContainsFocus Then
            ' A toggle change without focus is reverted by re-reading the real installed state.
            RefreshCashierAgentStatus()
            Return
        End If
        ' off holds the toggle's new IsOn value, so True means install and False means uninstall.
        Dim off = CashierAgentToggle.IsOn
        ' The busy flag and the disabled toggle block a second toggle while the install or
        ' uninstall runs on a worker thread.
        _cashierAgentBusy = True
        CashierAgentToggle.Enabled = False
        CashierAgentStatusLabel.Text = If(off, "جاري التشغيل...", "جاري الإيقاف وحذف ملفات المساعد...")
        Dim code As Integer
        Try
            code = Await Task.Run(Function() If(off, SilaCashierAgentHost.InstallForCurrentUser(),
                                                SilaCashierAgentHost.UninstallForCurrentUser()))
            If off AndAlso code = 0 Then
                ' Only after a successful install, waits 1500 ms before the status refresh below
                ' reads IsInstalled and the status text.
                Await Task.Delay(1500)
            End If
        Catch ex As Exception
            ' Any exception is reported the same as a non-zero exit code, so the user sees the
            ' error message.
            code = 1
        End Try
        ' The form may have closed during the await; its controls are no longer touched then.
        If IsDisposed Then Return
        _cashierAgentBusy = False
        ' The toggle is re-enabled only if the private features are still eligible after the
        ' operation.
        CashierAgentToggle.Enabled = VelratoPrivateFeatures.IsEligible()
        RefreshCashierAgentStatus()
        If code <> 0 Then
            XtraMessageBox.Show(If(off,
                "تعذر تشغيل مساعد كاشير سيلا ويب على هذا الجهاز.",
                "تعذر إيقاف مساعد كاشير سيلا ويب أو حذف ملفاته بالكامل على هذا الجهاز."),
                "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub


    ''' <summary>
    ''' The Store tab is shown only when the store is available, the private
    ''' features are eligible and the current user has at least one Store right
    ''' (settings/publish/prices/images/orders).
    ''' </summary>
    Private Sub StoreSettingsShown(sender As Object, e As EventArgs) _
        Handles MyBase.Load, Me.Shown
        ' Runs on both Load and Shown; the permission check behind StoreTabAllowedOnce is cached,
        ' so the database is queried at most once per form.
        Dim show As Boolean = VelratoStoreAvailability.IsAvailable AndAlso _
                              VelratoPrivateFeatures.IsEligible() AndAlso _
                              StoreTabAllowedOnce()
        ' Keep visibility current in case availability changed.
        XtraTabPageStore.PageVisible = show
        ' Only build the store page if it is actually selected.
        If show AndAlso XtraTabControl1.SelectedTabPage Is XtraTabPageStore Then
            ' Building the store control waits until its page is the selected one;
            ' StoreSettingsPageChanged covers later selection.
            EnsureStoreSettings()
        End If
    End Sub

    Private Sub StoreSettingsPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) _
        Handles XtraTabControl1.SelectedPageChanged
        If e.Page Is XtraTabPageStore Then EnsureStoreSettings()
    End Sub

    Private Sub EnsureStoreSettings()
        ' storeSettingsAdded is set before the build, so even a failing TryAction is not retried
        ' on later page changes.
        If storeSettingsAdded OrElse Not VelratoStoreAvailability.IsAvailable OrElse Not VelratoPrivateFeatures.IsEligible() Then Return
        storeSettingsAdded = True
        SilaStoreDesktop.TryAction(Sub()
                                       XtraTabPageStore.Controls.Add(New VelratoStoreSettingsControl(SilaStoreDesktop.Repository()))
                                   End Sub)
    End Sub

    Private Function StoreTabAllowedOnce() As Boolean
        ' The cached Nullable value lets a False result stick as well as True.
        If storeTabAllowedCached.HasValue Then Return storeTabAllowedCached.Value
        storeTabAllowedCached = StoreTabAllowed()
        Return storeTabAllowedCached.Value
    End Function

    Private Shared Function StoreTabAllowed() As Boolean
        Try
            Dim userNo As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            ' User number 0 is always allowed and any negative number is always refused, without
            ' reading the database.
            If userNo = 0 Then Return True
            If userNo < 0 Then Return False
            ' The extra Store right columns are tested only if ChStoreSettings exists in
            ' TblSecurity; otherwise only BarSecurity grants access.
            Dim chStore As String = If(TelvaBexModule.OBJ.CheckRecordExsist( _
                "SELECT 1 WHERE COL_LENGTH('dbo.TblSecurity','ChStoreSettings') IS NOT NULL"), _
                " OR s.ChStoreSettings=1 OR s.ChStorePublish=1 OR s.ChStorePrices=1 OR s.ChStoreImages=1 OR s.ChStoreOrders=1", "")
            Dim count As Integer = Convert.ToInt32(SilaStoreDesktop.Repository().Read( _
                "SELECT COUNT(*) FROM dbo.TblUser u JOIN dbo.TblSecurity s ON s.GroupNo=u.GroupNo WHERE u.UserNo=@u AND (s.BarSecurity=1" & chStore & ")", _
                "@u", userNo).Rows(0).Item(0))
            ' Allowed when at least one security row of the user's group grants BarSecurity or any
            ' of the Store rights.
            Return count > 0
        Catch ex As Exception
            Trace.TraceWarning("Store settings tab permission unavailable: " & ex.GetType().Name)
            ' Any failure while reading permissions hides the tab and logs only the exception
            ' type.
            Return False
        End Try
    End Function

    Private Sub PrivateSettingsEligibilityChanged(sender As Object, e As EventArgs)
        ' BeginInvoke needs a live window handle, so the event is dropped before the handle exists
        ' or after disposal starts.
        If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then Return
        Try
            ' BeginInvoke queues the visibility update onto the form's UI thread, so it works
            ' whichever thread raises Changed; disposal is checked again when it runs.
            BeginInvoke(DirectCast(Sub()
                                      If Not IsDisposed AndAlso Not Disposing Then ApplySilaPrivateFeatureVisibility()
                                  End Sub, Action))
        Catch ex As InvalidOperationException
            ' The handle can be destroyed between the check above and BeginInvoke, which then
            ' throws InvalidOperationException; the refresh is skipped.
            Trace.TraceWarning("Settings eligibility refresh skipped: " & ex.GetType().Name)
        End Try
    End Sub

    Private Sub PrivateSettingsClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler VelratoPrivateFeatures.Changed, AddressOf PrivateSettingsEligibilityChanged
    End Sub

    Private Sub RefreshSilaWebSettingsVisibility()
        Dim show = SilaWebAvailability.IsAvailable AndAlso VelratoPrivateFeatures.IsEligible()
        ' Create the tab once, then toggle PageVisible in place.
        If _silaWebSettingsTab Is Nothing Then
            If show Then
                _silaWebSettingsTab = New SilaWebTab()
                _silaWebSettingsTab.Controls.Add(New SilaWebSettingsControl(
                        New SilaWebRepository(TelvaBexModule.OBJ.SQLconn.ConnectionString,
                                              VelratoWorkspaceAuthorizationService.CurrentUserNumber())))
                XtraTabControl1.TabPages.Add(_silaWebSettingsTab)
            End If
        End If
        If _silaWebSettingsTab IsNot Nothing Then
            _silaWebSettingsTab.PageVisible = show
        End If
    End Sub

    Private Async Sub SilaWebSettingsShown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Subscribing before RefreshAsync means any Changed event raised by that refresh reaches
        ' PrivateSettingsEligibilityChanged.
        AddHandler VelratoPrivateFeatures.Changed, AddressOf PrivateSettingsEligibilityChanged
        ApplySilaPrivateFeatureVisibility()
        ' Refresh eligibility on entry too.
        Await VelratoPrivateFeatures.RefreshAsync()
    End Sub

    Private Async Sub LoadOfflineStatusLine()
        OfflineStatusLabel.Text = "جارٍ قراءة حالة النسخ المحلية..."
        Dim t As String
        Try
            ' The status is read asynchronously so the placeholder text stays visible while the
            ' query runs.
            t = Await VelratoBranchOfflineStatusLine.ReadAsync(TelvaBexModule.OBJ.SQLconn.ConnectionString)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            t = "تُعرض الفروع التي لها نسخة محلية بعد الاتصال بالشركة."
        End Try
        ' The form or label may have been disposed during the await, so the result is discarded
        ' then.
        If IsDisposed OrElse OfflineStatusLabel.IsDisposed Then Return
        OfflineStatusLabel.Text = t
    End Sub

End Class
