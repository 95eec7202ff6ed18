' Shows the current license in a dialog and lets the user refresh it online, suspend (remove) the
' local activation, or copy a support report. On load, ReloadLicenseFields fills the labels from
' GlobalVariables and decides whether the expiry rows and the Timer1 countdown are active. It then
' calls UpdateLicenseStatus, which derives the status text and button states. The online refresh
' runs on BackgroundWorker1, and its completion handler reloads the fields before reporting the
' outcome. Suspension is an awaited call guarded by _suspendInProgress, which also blocks closing,
' and each path checks the other's busy state so only one license operation runs at a time.
Imports System.Data.SqlClient
Imports System.Math
Imports DevExpress.XtraEditors

Public Class frmActivationInfo
    Dim ChngFlg As String = ""          '' Changed Property
    'We Will Declare SQLClient Variables
    Private chgOnLineActiveConn As New SqlConnection

    '' 3.13 - REP-2 — snapshot of ActivationModule at label update time.
    Private oldActivaitionModule_Vaule As String = ""

    '' Result from the background license refresh.
    Private RefreshResult As SilaLicenseRefreshResult = Nothing

    ''' <summary>
    ''' Set only while BtnSuspend_Click awaits. While it is True, FormClosing cancels every close,
    ''' and the refresh, suspend and support-report buttons do nothing.
    ''' </summary>
    Private _suspendInProgress As Boolean
    ''' <summary>True when another part of the app should auto-open licensing UI after the user confirmed activation removal.</summary>
    Public Property ActivationWasCleared As Boolean

    ''' <summary>True when the last license refresh detected changed module permissions.</summary>
    Public ReadOnly Property LicensePermissionsChanged As Boolean
        Get
            ' False until a background refresh on this form has stored a result, and after that it
            ' reflects only the most recent refresh.
            Return RefreshResult IsNot Nothing AndAlso RefreshResult.ModuleChanged
        End Get
    End Property

    ''' <summary>
    ''' Recomputes the expiry label and the remaining time against
    ''' SilaActivationRuntime.EffectiveLicenseUtc rather than the local clock. It is called from
    ''' ReloadLicenseFields, from UpdateLicenseStatus and on every Timer1 tick.
    ''' </summary>
    Public Sub calRemainTrailPeriod()

        LBLEXPIREDATE.Text = GlobalVariables.ActivationExpireDate.ToString("dd/MM/yyyy")
        Dim effectiveUtc As DateTime = SilaActivationRuntime.EffectiveLicenseUtc()
        ' The expiry date is converted to UTC before subtracting, so both operands are in the same
        ' time zone.
        Dim remainingText As String = FormatRemaining(GlobalVariables.ActivationExpireDate.ToUniversalTime() - effectiveUtc)
        ' An empty string from FormatRemaining means zero or negative time left, which selects the
        ' subscription-ended or trial-ended wording.
        If remainingText = "" Then
            LBLREMAINDAYS.Text = If(GlobalVariables.ActivateionType = "Subscription", "انتهى الاشتراك", "انتهت النسخة التجريبية")
        Else
            LBLREMAINDAYS.Text = remainingText
        End If

    End Sub


    Private Sub TrmFadeIn_Tick(sender As Object, e As EventArgs) Handles TrmFadeIn.Tick
        Me.Opacity += 0.05
        ' Once the form is fully opaque, the fade is stopped and the form is left at 0.99 rather
        ' than 1.
        If Me.Opacity = 1 Then
            Me.Opacity = 0.99
            Me.TrmFadeIn.Enabled = False
        End If
    End Sub

    Private Sub frmActivationInfo_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If TelvaBexModule.SystemTypeName = TelvaBexModule.VelratoName Then
            PictureBox3.Image = My.Resources.Resources.Velrato_Logo
            lbllogo.Text = "© " & Now.Year & " VELRATO Technology. All Rights Reserved"
        ElseIf TelvaBexModule.SystemTypeName = TelvaBexModule.PelvatixName Then
            PictureBox3.Image = My.Resources.Resources.Pelvatix_logo_side
            lbllogo.Text = "© " & Now.Year & " Pelvatix Company. All Rights Reserved"
        End If

        ' The form starts fully transparent, and TrmFadeIn then raises Opacity by 0.05 per tick.
        Me.Opacity = 0.0
        TrmFadeIn.Enabled = True
        '' Show the version if possible.
        Try
            ' The Tag keeps the version text so ReloadLicenseFields can restore lblVersion.Text
            ' later. If building it throws, the Tag stays unset and the label falls back to the
            ' system type text.
            lblVersion.Tag = "الإصدار " & TelvaBexVersion & " (" & TelvaBexVersionDate & ")"

            lblVersion.Text = lblVersion.Tag.ToString
        Catch ex As Exception
            lblVersion.Text = "" & TelvaBexModule.SystemTypeText & ""
        End Try

        ' Fields are loaded before the theme handler is attached. ApplyInfoTheme then runs once
        ' now and again on every skin change.
        ReloadLicenseFields()
        AddHandler LookAndFeel.StyleChanged, AddressOf ApplyInfoTheme
        ApplyInfoTheme()
    End Sub

    ''' <summary>
    ''' The activation type selects one of three layouts. A full version hides the expiry rows and
    ''' stops Timer1. A trial or subscription shows them and starts the countdown. Any other value
    ''' blanks the type and hides the expiry rows.
    ''' </summary>
    Private Sub ReloadLicenseFields()
        LBLACTIVATIONOWNER.Text = GlobalVariables.ActivationKeyOwner
        LBLPCSERIAL.Text = SilaDeviceIdentity.DisplaySerial(GlobalVariables.MachineSerial)
        LBLACTIVATIONCODE.Text = GlobalVariables.ActivationKeyCode
        ' Snapshot of the module string at label-update time; a successful refresh overwrites it
        ' again.
        oldActivaitionModule_Vaule = GlobalVariables.ActivationModule
        LBLPLAN.Text = GlobalVariables.GET_LICENSE_PLAN_STRING(GlobalVariables.ActivationModule)
        If GlobalVariables.ActivateionType = "Full Version" Then
            ' Tag is Nothing when the version text could not be built, so it is set to empty
            ' before ToString is called.
            If IsNothing(lblVersion.Tag) Then lblVersion.Tag = ""
            lblVersion.Text = lblVersion.Tag.ToString
            LBLACTIVATIONTYPE.Text = "دائم"
            SetExpiryRowsVisible(False)
            Timer1.Enabled = False
        ElseIf GlobalVariables.ActivateionType = "Trail Version" OrElse GlobalVariables.ActivateionType = "Subscription" Then
            Dim d = If(GlobalVariables.ActivateionType = "Subscription", "اشتراك", "تجريبي")
            If Not IsNothing(lblVersion.Tag) Then
                lblVersion.Text = lblVersion.Tag.ToString
            End If
            LBLACTIVATIONTYPE.Text = d
            SetExpiryRowsVisible(True)
            calRemainTrailPeriod()
            ' Rewrites the expiry label that calRemainTrailPeriod just set, using the same
            ' dd/MM/yyyy pattern.
            LBLEXPIREDATE.Text = String.Format("{0:dd/MM/yyyy}", GlobalVariables.ActivationExpireDate)
            Timer1.Enabled = True
        Else
            LBLACTIVATIONTYPE.Text = ""
            SetExpiryRowsVisible(False)
            Timer1.Enabled = False
        End If
        ' Status and button states are always recomputed last, after the type-specific layout is
        ' applied.
        UpdateLicenseStatus()
    End Sub

    ''' <summary>
    ''' Reads the Window, WindowText and Control colors from the active skin, falling back to system
    ''' colors when the skin lacks one. Labels receive only the foreground color, while the
    ''' read-only text boxes also receive the control background.
    ''' </summary>
    Private Sub ApplyInfoTheme()
        Dim skin = DevExpress.Skins.CommonSkins.GetSkin(LookAndFeel)
        Dim formBackColor = skin.Colors.GetColor("Window", SystemColors.Window)
        Dim formForeColor = skin.Colors.GetColor("WindowText", SystemColors.WindowText)
        Dim controlBackColor = skin.Colors.GetColor("Control", SystemColors.Control)
        Appearance.BackColor = formBackColor
        Appearance.Options.UseBackColor = True
        BackColor = formBackColor
        pnlLicenseBody.BackColor = formBackColor
        PictureBox3.BackColor = formBackColor
        For Each lbl As Label In {Label1, Label2, Label3, Label4, Label6, Label7, Label48, Label50, LBLPLAN, LBLPLAN_Details, lblVersion, lbllogo, LabelAgrement}
            lbl.ForeColor = formForeColor
        Next
        For Each txt As TextBox In {LBLACTIVATIONOWNER, LBLPCSERIAL, LBLACTIVATIONCODE, LBLACTIVATIONSTATUS, LBLACTIVATIONTYPE, LBLREMAINDAYS, LBLEXPIREDATE}
            txt.BackColor = controlBackColor
            txt.ForeColor = formForeColor
        Next
    End Sub

    Private Sub SetExpiryRowsVisible(visible As Boolean)
        Label6.Visible = visible
        Label3.Visible = visible
        LBLREMAINDAYS.Visible = visible
        LBLEXPIREDATE.Visible = visible
    End Sub

    ''' <summary>
    ''' Zero or negative spans return an empty string, which callers treat as expired. For 2 days 5
    ''' hours 30 minutes, days is 2 and Hours is 5, so the result is the day and hour parts joined
    ''' by the connector, with minutes omitted. For 45 minutes only the minute part appears. For 30
    ''' seconds the list is empty, and the less-than-a-minute text is returned.
    ''' </summary>
    Private Shared Function FormatRemaining(value As TimeSpan) As String
        If value <= TimeSpan.Zero Then
            Return ""
        End If

        ' Flooring TotalDays gives whole days. Hours is then the remainder below one day, so no
        ' time is counted twice.
        Dim days = CInt(Math.Floor(value.TotalDays))
        Dim parts As New List(Of String)
        If days > 0 Then parts.Add(days.ToString() & " يوم")
        If value.Hours > 0 Then parts.Add(value.Hours.ToString() & " ساعة")
        ' Minutes are shown only within the last day, which keeps longer spans to days and hours.
        If days = 0 AndAlso value.Minutes > 0 Then parts.Add(value.Minutes.ToString() & " دقيقة")

        If parts.Count = 0 Then
            Return "أقل من دقيقة"
        End If

        Return String.Join(" و", parts)
    End Function

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Call calRemainTrailPeriod()
    End Sub

    ''' <summary>
    ''' Only an oversized form is changed: it is clamped to the screen's working area and centered.
    ''' For a 1200x800 form on a 1366x728 area, the size becomes 1200x728, Left is (1366-1200)\2 =
    ''' 83 and Top is 0.
    ''' </summary>
    Private Sub frmActivationInfo_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim workingArea = Screen.FromControl(Me).WorkingArea
        If Me.Width > workingArea.Width OrElse Me.Height > workingArea.Height Then
            Dim targetSize = New Size(Math.Min(Me.Width, workingArea.Width), Math.Min(Me.Height, workingArea.Height))
            Me.Bounds = New Rectangle(
                workingArea.Left + (workingArea.Width - targetSize.Width) \ 2,
                workingArea.Top + (workingArea.Height - targetSize.Height) \ 2,
                targetSize.Width,
                targetSize.Height)
        End If
    End Sub

    '3.13 - TRP-1: keep the form open while a suspend is in progress.
    Private Sub frmActivationInfo_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is refused while a suspend is awaiting, so its continuation still has a live
        ' form to update.
        If _suspendInProgress Then
            e.Cancel = True
            Return
        End If
        ' Stops the countdown so no further ticks update labels after the form closes.
        Timer1.Enabled = False
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and touches no controls. It refreshes using the work snapshot
    ''' captured on the UI thread; TryCast yields Nothing if the argument has another type. The
    ''' result goes both into the field and into e.Result.
    ''' </summary>
    Public Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        RefreshResult = SilaActivationRuntime.TryRefreshLicenseOnline(SilaLicenseRefreshMode.Manual, 8, TryCast(e.Argument, SilaLicenseWork))
        e.Result = RefreshResult
    End Sub

    Public Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' The form may already be gone when the worker finishes, so nothing is updated in that
        ' case.
        If IsDisposed OrElse Disposing Then Return
        ' Fields are reloaded before any message, so the labels show the post-refresh state even
        ' on failure, and UpdateLicenseStatus recomputes the button states.
        ReloadLicenseFields()

        ProgressPanel1.Visible = False
        If e.Error IsNot Nothing OrElse e.Cancelled Then
            XtraMessageBox.Show("تعذر إكمال تحديث الاشتراك. أعد المحاولة لاحقًا؛ التفعيل الحالي محفوظ.",
                    "تحديث الاشتراك", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Falls back from e.Result to the stored field and finally to a synthesized Error result,
        ' so result is never Nothing below.
        Dim result = TryCast(e.Result, SilaLicenseRefreshResult)
        If result Is Nothing Then result = RefreshResult
        If result Is Nothing Then result = SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Error, "تعذر إكمال تحديث الاشتراك. أعد المحاولة لاحقًا؛ التفعيل الحالي محفوظ.", False, Nothing)
        If result.Status = SilaLicenseRefreshStatus.Success Then
            ' After a successful refresh the module snapshot is taken again from the new global
            ' value.
            oldActivaitionModule_Vaule = GlobalVariables.ActivationModule

            Dim bizMessage As New DevExpress.XtraEditors.XtraMessageBoxArgs
            bizMessage.AutoCloseOptions.ShowTimerOnDefaultButton = True
            bizMessage.DefaultButtonIndex = 0
            bizMessage.Icon = SystemIcons.Information
            bizMessage.Caption = "تحديث الاشتراك"
            ' The expiry date line is added only for subscriptions, compared case-insensitively.
            bizMessage.Text = "تم تحديث بيانات الاشتراك بنجاح." & Environment.NewLine &
                If(String.Equals(GlobalVariables.ActivateionType, "Subscription", StringComparison.OrdinalIgnoreCase),
                    "ينتهي الاشتراك بتاريخ " & GlobalVariables.ActivationExpireDate.ToString("dd/MM/yyyy HH:mm"),
                    String.Empty)
            bizMessage.Buttons = {DialogResult.OK}
            XtraMessageBox.Show(bizMessage).ToString()
        ElseIf result.Status = SilaLicenseRefreshStatus.Unchanged Then
            XtraMessageBox.Show("لا يوجد تحديث جديد؛ التفعيل الحالي ساري.",
                    "تحديث الاشتراك", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf result.Status = SilaLicenseRefreshStatus.InvalidLicenseConfirmed Then
            XtraMessageBox.Show(result.Message,
                    "الاشتراك", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            XtraMessageBox.Show(result.Message,
                    "تحديث الاشتراك", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        ' With no company selected there is nothing to refresh. A running suspend, a pending reset
        ' or a busy worker also make the click a no-op.
        If SilaActivationRuntime.CaptureLicenseWork().Route = SilaLicenseRoute.NoCompany Then Return
        If _suspendInProgress OrElse SilaActivationRuntime.IsActivationResetPending OrElse BackgroundWorker1.IsBusy Then Return

        ProgressPanel1.Visible = True
        ' Both buttons stay disabled until the completion handler's ReloadLicenseFields calls
        ' UpdateLicenseStatus.
        SimpleButton1.Enabled = False
        BtnSuspend.Enabled = False
        If Not BackgroundWorker1.IsBusy Then
            ' A fresh snapshot is captured here and passed as the worker argument, so DoWork never
            ' reads UI-thread state.
            BackgroundWorker1.RunWorkerAsync(SilaActivationRuntime.CaptureLicenseWork())
        End If
    End Sub

    ''' <summary>
    ''' With no company selected, both buttons are disabled and the countdown is stopped. Otherwise
    ''' the status is chosen in a fixed order of precedence: a pending reset, then an uninitialized
    ''' license, then an allowed license, then a confirmed stop or expiry, and finally the offline
    ''' grace text.
    ''' </summary>
    Private Sub UpdateLicenseStatus()
        If SilaActivationRuntime.CaptureLicenseWork().Route = SilaLicenseRoute.NoCompany Then
            LBLACTIVATIONSTATUS.Text = If(SilaActivationRuntime.PeekStoredActivation(), "توجد بيانات تفعيل محفوظة — اختر الشركة للتحقق.", "اختر الشركة أولًا، أو أدخل كود جهاز جديد.")
            SimpleButton1.Enabled = False
            BtnSuspend.Enabled = False
            Timer1.Enabled = False
            Return
        End If

        If GlobalVariables.ActivateionType = "Subscription" OrElse GlobalVariables.ActivateionType = "Trail Version" Then
            calRemainTrailPeriod()
        End If

        ' The local decision is evaluated even when an earlier branch wins; only the later
        ' branches read it.
        Dim decision = SilaActivationRuntime.EvaluateLocalLicense(Nothing)
        If SilaActivationRuntime.IsActivationResetPending Then
            LBLACTIVATIONSTATUS.Text = "حذف محلي غير مكتمل — أعد المحاولة"
        ElseIf Not SilaActivationRuntime.IsLocalLicenseInitialized Then
            LBLACTIVATIONSTATUS.Text = "غير مفعّل"
        ElseIf decision.IsAllowed Then
            LBLACTIVATIONSTATUS.Text = "مفعّل"
        ElseIf IsConfirmedStop() OrElse decision.Reason = LicenseDecisionReason.Expired Then
            LBLACTIVATIONSTATUS.Text = "موقوف: " & StopReasonText(decision)
        Else
            LBLACTIVATIONSTATUS.Text = "تعذر التحقق الآن، يعمل حتى " & OfflineWorkUntilText()
        End If

        ' A pending reset blocks refreshing but not the suspend button.
        SimpleButton1.Enabled = Not _suspendInProgress AndAlso Not BackgroundWorker1.IsBusy AndAlso Not SilaActivationRuntime.IsActivationResetPending
        BtnSuspend.Enabled = Not _suspendInProgress AndAlso Not BackgroundWorker1.IsBusy
    End Sub

    ''' <summary>
    ''' True only when the last refresh result was an authoritative stop. Any other disallowed
    ''' decision that is not Expired falls through to the offline text.
    ''' </summary>
    Private Function IsConfirmedStop() As Boolean
        Dim result = SilaActivationRuntime.LastRefreshResult
        Return result IsNot Nothing AndAlso result.AuthorityKind = SilaLicenseAuthorityKind.AuthoritativeStop
    End Function

    ''' <summary>
    ''' Uses the trimmed ResultCode of the last refresh. If that is blank, it becomes EXPIRED for an
    ''' expiry decision and STOPPED otherwise; with no refresh result and an Expired decision, it
    ''' returns EXPIRED.
    ''' </summary>
    Private Function StopReasonText(decision As LicenseRuntimeDecision) As String
        Dim result = SilaActivationRuntime.LastRefreshResult
        Dim code = If(result Is Nothing, "", If(result.ResultCode, "").Trim())
        If code.Length = 0 AndAlso decision.Reason = LicenseDecisionReason.Expired Then code = "EXPIRED"
        If code.Length = 0 Then code = "STOPPED"
        Return code
    End Function

    ''' <summary>
    ''' Returns the earlier of the expiry date and the last verification plus the offline-days
    ''' allowance, which is at least 1. With an allowance of 0 and verification on day D, the grace
    ''' date is D+1, unless the expiry comes sooner.
    ''' </summary>
    Private Function OfflineWorkUntilText() As String
        Dim until = GlobalVariables.ActivationExpireDate
        If GlobalVariables.LastLicenseVerifiedUtc <> DateTime.MinValue Then
            Dim graceUntil = GlobalVariables.LastLicenseVerifiedUtc.ToLocalTime().AddDays(Math.Max(1, GlobalVariables.LicenseOfflineBlockDays))
            ' An unset expiry (MinValue) is replaced by the grace date.
            If until = DateTime.MinValue OrElse graceUntil < until Then until = graceUntil
        End If
        ' Dates within one day of MinValue, or equal to MaxValue, are reported as unknown.
        Return If(until <= DateTime.MinValue.AddDays(1) OrElse until = DateTime.MaxValue, "غير معروف", until.ToString("yyyy/MM/dd"))
    End Function

    '3.13s -  SUP-ACK — copy a diagnostic block to clipboard.
    Private Sub BtnSupportReport_Click(sender As Object, e As EventArgs) Handles BtnSupportReport.Click
        ' Builds the device report, the count of stored activation roots and up to the last 40
        ' activation-log lines into one text block.
        If _suspendInProgress OrElse BackgroundWorker1.IsBusy Then Return
        Dim lines As New List(Of String)
        lines.Add(SilaDeviceIdentity.SupportReport())
        lines.Add("عدد مجلدات التفعيل: " & SilaActivationRuntime.StoredActivationRootCount().ToString())
        Dim recentLogLines = VelratoActivationLog.ReadTailLines(40)
        If recentLogLines.Length > 0 Then
            lines.Add(String.Empty)
            lines.Add("آخر أسطر من سجل التفعيل (activation.log):")
            lines.AddRange(recentLogLines)
        End If

        ' Clipboard.SetText throws ExternalException when another process holds the clipboard.
        ' That case is logged and the user is asked to retry.
        Try
            Clipboard.SetText(String.Join(Environment.NewLine, lines))
            XtraMessageBox.Show(Me,
                "نُسخ تقرير الدعم إلى الحافظة. ألصقه في رسالتك إلى سيلا.",
                "تقرير الدعم", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Runtime.InteropServices.ExternalException
            Trace.WriteLine("Support report copy skipped: clipboard busy.")
            XtraMessageBox.Show(Me,
                "الحافظة مشغولة؛ أعد المحاولة بعد لحظات.",
                "تقرير الدعم", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub LBLPLAN_MouseHover(sender As Object, e As EventArgs) Handles LBLPLAN.MouseHover
        ToolTip1.SetToolTip(LBLPLAN, FriendlyFeatureList(GlobalVariables.ActivationModule))
    End Sub

    ''' <summary>
    ''' Splits the pipe-separated module string, trims each item and drops blanks and NONE in any
    ''' casing, then joins the rest with the Arabic comma. "A| NONE ||B" becomes "A، B", and Nothing
    ''' becomes an empty string.
    ''' </summary>
    Private Shared Function FriendlyFeatureList(value As String) As String
        Dim items = (If(value, String.Empty)).Split("|"c).Select(Function(x) x.Trim()).Where(Function(x) x.Length > 0 AndAlso Not String.Equals(x, "NONE", StringComparison.OrdinalIgnoreCase)).ToArray()
        Return String.Join("، ", items)
    End Function

    Private Sub LabelAgrement_Click(sender As Object, e As EventArgs) Handles LabelAgrement.Click
        Dim agreementForm As New FrmAgrement
        agreementForm.ShowDialog(Me)
    End Sub

    Private Sub LBLPLAN_TextChanged(sender As Object, e As EventArgs) Handles LBLPLAN.TextChanged
        ' Keeps the details line in step with the plan label by recomputing it from the module
        ' string whenever the plan text changes.
        LBLPLAN_Details.Text = FriendlyFeatureList(GlobalVariables.ActivationModule)
    End Sub

    Private Async Sub BtnSuspend_Click(sender As Object, e As EventArgs) Handles BtnSuspend.Click
        If SilaActivationRuntime.CaptureLicenseWork().Route = SilaLicenseRoute.NoCompany _
                OrElse _suspendInProgress OrElse BackgroundWorker1.IsBusy Then Return
        ' The flag is set before the await, so closing and the other license actions are blocked.
        ' The UpdateLicenseStatus call that follows disables both buttons.
        _suspendInProgress = True
        Try
            ProgressPanel1.Visible = True
            UpdateLicenseStatus()
            Dim cleared = Await VelratoActivationResetUi.ConfirmAndSuspendAsync(Me)
            If cleared Then
                Me.ActivationWasCleared = True
                ' Cleared before Close because FormClosing cancels any close while the flag is
                ' set. DialogResult and ActivationWasCleared tell the caller that activation was
                ' removed.
                _suspendInProgress = False
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        Finally
            _suspendInProgress = False
            ' After Close the form may already be disposed, so controls are touched only while it
            ' is still alive.
            If Not IsDisposed AndAlso Not Disposing Then
                ProgressPanel1.Visible = False
                UpdateLicenseStatus()
            End If
        End Try

        ' Runs even after the form has closed. If the local reset is still pending, it is handed
        ' to the startup coordinator.
        If SilaActivationRuntime.IsActivationResetPending Then
            VelratoStartupCoordinator.HandleLocalActivationCleared()
        End If
    End Sub
End Class
