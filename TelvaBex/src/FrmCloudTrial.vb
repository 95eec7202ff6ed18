' Runs the cloud trial sign-up wizard: company details, then login details, then WhatsApp phone
' verification, then server provisioning, with a side path that binds an already prepared company.
' Page handlers validate input and move between pages; SendAsync and VerifyAsync produce the
' challenge and verification that StartTrialRequestAsync passes on to SilaCloudRuntime. Shared
' fields hold the phone state: context, challenge, verification, attempted, unknownRequest and
' phoneGeneration. InvalidatePhone clears that state whenever the number, country or activity
' changes. A single busy flag, set through SetBusy, keeps overlapping async operations from
' starting while one is running.
Imports System.Globalization
Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraWizard

Public Class FrmCloudTrial

    ''' <summary>
    ''' Cancelled when the form closes, so any request still waiting on this token ends with
    ''' OperationCanceledException.
    ''' </summary>
    Private ReadOnly cancellation As New CancellationTokenSource
    Private context As VelratoCloudTrialPhoneContext
    Private challenge As VelratoCloudTrialPhoneChallenge
    Private verification As SilaCloudTrialVerification
    ''' <summary>
    ''' Measures time since the last send request; RefreshCountdown subtracts it from retrySeconds
    ''' to get the resend wait left.
    ''' </summary>
    Private ReadOnly resendClock As New Stopwatch
    Private retrySeconds As Integer
    Private busy As Boolean
    Private loaded As Boolean
    Private attempted As Boolean
    ''' <summary>
    ''' Bumped on every phone invalidation and on close; SendAsync compares it with its captured
    ''' copy and drops a reply that arrives after the inputs changed.
    ''' </summary>
    Private phoneGeneration As Integer
    ''' <summary>
    ''' True when the outcome of the last send is not known (cancelled or failed); the next send
    ''' then continues the same attempt instead of starting a fresh one.
    ''' </summary>
    Private unknownRequest As Boolean
    Private trialReleased As Boolean
    Private claimBlocked As Boolean
    ''' <summary>
    ''' Set on the first automatic send so that later visits to the phone page ask the user to send
    ''' manually.
    ''' </summary>
    Private autoSent As Boolean

    ''' <summary>
    ''' Shows a modal password dialog and returns the typed text unchanged, or Nothing if the user
    ''' cancels. The dialog closes with OK only once ValidateInitialPassword accepts the text;
    ''' otherwise it shows the message and stays open.
    ''' </summary>
    Friend Shared Function AskInitialPassword(owner As IWin32Window, customer As String) As String
        Using form As New XtraForm()
            Using password As New TextEdit()
                form.Text = "سيلا ERP — بيانات الدخول"
                form.IconOptions.Image = My.Resources.OS_png
                Dim root = New TableLayoutPanel() With {.Dock = DockStyle.Fill, .Padding = New Padding(16), .ColumnCount = 1, .RowCount = 5}
                root.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
                ' A negative height marks the one percent row that fills the leftover space; the
                ' other rows are fixed pixel heights. For example, -1 becomes a 100% row.
                For Each height As Integer In {80, 44, 44, -1, 44}
                    root.RowStyles.Add(New RowStyle(If(height < 0, SizeType.Percent, SizeType.Absolute), If(height < 0, 100, height)))
                Next
                root.Controls.Add(SilaEntryDialogLayout.Header("بيانات دخول شركتك", "اسم الدخول: " & customer, Nothing, Nothing), 0, 0)
                root.Controls.Add(New LabelControl() With {.Text = "كلمة المرور", .Dock = DockStyle.Fill, .AutoSizeMode = LabelAutoSizeMode.Vertical}, 0, 1)
                password.Properties.UseSystemPasswordChar = True
                password.Properties.MaxLength = 128
                password.Properties.AutoHeight = False
                password.Dock = DockStyle.Fill
                password.RightToLeft = RightToLeft.No
                password.Name = "InitialPassword"
                password.TabIndex = 0
                root.Controls.Add(password, 0, 2)
                Dim validation As New LabelControl() With {.Name = "PasswordValidation", .Dock = DockStyle.Fill, .AutoSizeMode = LabelAutoSizeMode.Vertical}
                validation.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
                root.Controls.Add(validation, 0, 3)
                Dim actions = New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 1, .RightToLeft = RightToLeft.Yes}
                actions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
                actions.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130))
                actions.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
                Dim confirm As New SimpleButton() With {.Name = "ConfirmPassword", .Text = "متابعة", .Dock = DockStyle.Fill, .TabIndex = 1}
                Dim cancel As New SimpleButton() With {.Text = "إلغاء", .Dock = DockStyle.Fill, .DialogResult = DialogResult.Cancel, .TabIndex = 2}
                AddHandler confirm.Click, Sub()
                                              Try
                                                  ' ValidateInitialPassword signals rejection with
                                                  ' ArgumentException; only that exception keeps the
                                                  ' dialog open with the message shown below the
                                                  ' field.
                                                  SilaCloudRuntime.ValidateInitialPassword(password.Text)
                                                  form.DialogResult = DialogResult.OK
                                              Catch ex As ArgumentException
                                                  validation.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmCloudTrial.ValidatePassword", ex.Message)
                                                  password.Select()
                                              End Try
                                          End Sub
                actions.Controls.Add(confirm, 0, 0)
                actions.Controls.Add(cancel, 1, 0)
                root.Controls.Add(actions, 0, 4)
                form.Controls.Add(root)
                form.AcceptButton = confirm
                form.CancelButton = cancel
                SilaEntryDialogLayout.Configure(form)
                SilaEntryDialogLayout.Primary(confirm)
                AddHandler form.Shown, Sub(sender, e)
                                           password.Select()
                                       End Sub
                Return If(form.ShowDialog(owner) = DialogResult.OK, password.Text, Nothing)
            End Using
        End Using
    End Function


    ''' <summary>
    ''' The phone state is only invalidated once loaded is True, so designer setup does not trigger
    ''' InvalidatePhone. The trial text is filled in after loaded is set, so it resets the phone
    ''' state, which is still empty at that point.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ConfigurePrompt(activity, "مثال: شركة سيلا للتكنولوجيا")
        ConfigurePrompt(person, "مثال: سالم")
        ConfigurePrompt(companyPassword, "أدخل كلمة مرور الدخول")
        ConfigurePrompt(contact, "091-5550100")
        contact.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near

        ' Add any initialization after the InitializeComponent() call.
        wizard.SelectedPage = CompanyPage
        yearStart.DateTime = New Date(Date.Today.Year, 1, 1)
        loaded = True
        ' A saved but unfinished trial restores its name, phone and activity and locks them, so
        ' the resumed request keeps the values it was first made with.
        If SilaCloudRuntime.PendingTrial Then
            Dim trial = SilaCloudRuntime.TrialDetails()
            person.Text = trial(0)
            contact.Text = trial(1)
            activity.Text = trial(2)
            person.Properties.ReadOnly = True
            contact.Properties.ReadOnly = True
            activity.Properties.ReadOnly = True
        End If
        AddHandler Shown, AddressOf TrialShown
        AddHandler LookAndFeel.StyleChanged, Sub() ApplyWizardTheme()
        ApplyWizardTheme()
        ' On close, the timer is stopped, stale send replies are dropped and pending requests are
        ' cancelled. The password field is cleared, and any trial draft is discarded unless the
        ' form ended with OK.
        AddHandler FormClosed, Sub()
                                   countdown.Stop()
                                   phoneGeneration += 1
                                   cancellation.Cancel()
                                   companyPassword.Text = String.Empty
                                   If DialogResult <> DialogResult.OK Then SilaCloudRuntime.DiscardTrialDraft()
                               End Sub
    End Sub

    Private Shared Sub ConfigurePrompt(editor As TextEdit, prompt As String)
        editor.Properties.NullValuePrompt = prompt
        editor.Properties.NullValuePromptShowForEmptyValue = True
        editor.Properties.ShowNullValuePromptWhenFocused = False
    End Sub


    ''' <summary>
    ''' Reapplied whenever the skin changes. The page-title colour follows the form background:
    ''' brightness under 0.5 counts as a dark skin and gets the lighter blue.
    ''' </summary>
    Private Sub ApplyWizardTheme()
        Dim skin = DevExpress.Skins.CommonSkins.GetSkin(LookAndFeel)
        wizard.Appearance.AeroWizardTitle.ForeColor = skin.Colors.GetColor("WindowText", SystemColors.WindowText)
        wizard.Appearance.AeroWizardTitle.Options.UseForeColor = True
        wizard.Appearance.AeroWizardTitle.Font = New Font("Segoe UI", 10)
        wizard.Appearance.AeroWizardTitle.Options.UseFont = True
        brand.BackColor = Color.White
        wizard.Appearance.PageTitle.ForeColor = If(BackColor.GetBrightness() < 0.5F, Color.FromArgb(86, 190, 244), Color.FromArgb(0, 99, 161))
        wizard.Appearance.PageTitle.Options.UseForeColor = True
    End Sub

    ''' <summary>
    ''' When offline, the wizard closes as soon as it is shown. A pending trial jumps straight to
    ''' the provisioning page, with the progress bar stopped, waiting for the user to continue or
    ''' cancel.
    ''' </summary>
    Private Sub TrialShown(sender As Object, e As EventArgs)
        If Not SilaCloudRuntime.IsOnline Then
            Close()
            Return
        End If
        If SilaCloudRuntime.PendingTrial Then
            wizard.SelectedPage = ProvisionPage
            progress.Properties.Stopped = True
            SetStatus(progressStatus, "لديك طلب سابق لم يكتمل. اضغط «متابعة التجهيز» لمتابعته، أو «إلغاء» للبدء من جديد.", 1)
        End If
    End Sub

    Private Sub FooterClick(sender As Object, e As DevExpress.Utils.HyperlinkClickEventArgs) Handles footer.HyperlinkClick
        Process.Start(New ProcessStartInfo("https://wa.me/218915550100") With {.UseShellExecute = True})
    End Sub

    ''' <summary>
    ''' Severity 2 is shown as an error colour, 1 as a warning colour, and any other value as a
    ''' success colour; each has a lighter shade for dark skins. The call does nothing once the form
    ''' is being disposed, because late async callbacks may still reach it.
    ''' </summary>
    Private Sub SetStatus(label As LabelControl, message As String, severity As Integer)
        If IsDisposed OrElse Disposing Then Return
        label.Text = message
        Dim darkSkin = BackColor.GetBrightness() < 0.5F
        label.Appearance.ForeColor =
            If(severity = 2, If(darkSkin, Color.Salmon, Color.Firebrick),
            If(severity = 1, If(darkSkin, Color.Orange, Color.FromArgb(168, 86, 0)), If(darkSkin, Color.LightGreen, Color.FromArgb(25, 116, 57))))
        label.Appearance.Options.UseForeColor = True
    End Sub


    ''' <summary>
    ''' Enables or disables every navigation path together. Back from CompanyPage and from
    ''' ProvisionPage stays off in both states. The final RefreshCountdown call updates the resend
    ''' button at once, because its enabled state also depends on busy.
    ''' </summary>
    Private Sub SetBusy(value As Boolean)
        busy = value
        activateSubscription.Enabled = Not value
        LoginPage.AllowNext = Not value
        CompanyPage.AllowNext = Not value
        PhonePage.AllowNext = Not value
        CompanyPage.AllowBack = False
        LoginPage.AllowBack = Not value
        PhonePage.AllowBack = Not value
        ProvisionPage.AllowBack = False
        ProvisionPage.AllowFinish = Not value
        editPhone.Enabled = Not value
        RefreshCountdown(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' A paid company always qualifies. A trial company qualifies only while its expiry, in UTC, is
    ''' later than the given server time. A missing company or an empty id never qualifies.
    ''' </summary>
    Private Shared Function CanSelectActivationCompany(company As SilaCloudCompany, serverUtc As Date) As Boolean
        If company Is Nothing OrElse company.CompanyId = Guid.Empty Then Return False
        If company.Lifecycle = "Paid" Then Return True
        Return company.Lifecycle = "TrialActive" AndAlso
            company.TrialExpiresUtc.HasValue AndAlso company.TrialExpiresUtc.Value.ToUniversalTime() > serverUtc.ToUniversalTime()
    End Function

    ''' <summary>
    ''' Throws ArgumentException with a user-facing message for the first invalid field. The name
    ''' must be non-blank, at most 200 characters after trimming, and contain no control characters.
    ''' The phone is normalised here only to check it; the normalised value is thrown away.
    ''' </summary>
    Private Sub ValidateLogin()
        If String.IsNullOrWhiteSpace(person.Text) OrElse person.Text.Trim().Length > 200 OrElse
                person.Text.Any(AddressOf Char.IsControl) Then Throw New ArgumentException("أدخل اسم المستخدم.")
        SilaCloudRuntime.ValidateInitialPassword(companyPassword.Text)
        SilaCloudRuntime.NormalizeTrialPhonePreview(contact.Text, Convert.ToString(country.EditValue))
    End Sub

    ''' <summary>
    ''' Validates the company page and builds the setup sent to the server. The activity type must
    ''' match one of the combo's listed items. The fiscal year must fall between 1900 and 9998.
    ''' ChartType is always 2.
    ''' </summary>
    Private Function SelectedSetup() As VelratoCloudCompanySetup
        If String.IsNullOrWhiteSpace(activity.Text) OrElse activity.Text.Trim().Length > 200 Then Throw New ArgumentException("أدخل اسم الشركة أو النشاط.")
        If activityType.EditValue Is Nothing OrElse
                Not activityType.Properties.Items.Cast(Of DevExpress.XtraEditors.Controls.ImageComboBoxItem)().Any(Function(item) Equals(item.Value, activityType.EditValue)) Then
            Throw New ArgumentException("اختر نوع النشاط.")
        End If
        If yearStart.EditValue Is Nothing OrElse yearStart.DateTime.Year < 1900 OrElse yearStart.DateTime.Year > 9998 Then
            Throw New ArgumentException("اختر بداية السنة المالية.")
        End If
        Return New VelratoCloudCompanySetup() With {
            .ActivityType = Convert.ToInt32(activityType.EditValue),
            .ChartType = 2,
            .FiscalYearStart = yearStart.DateTime.Date}
    End Function

    ''' <summary>
    ''' The activity text is part of the send request and of the send attempt key, so changing it
    ''' invalidates the phone state just as changing the number does. Clearing challenge and
    ''' verification forces a new send and a new verification before provisioning.
    ''' </summary>
    Private Sub InvalidatePhone(sender As Object, e As EventArgs) Handles contact.TextChanged, country.EditValueChanged, activity.TextChanged
        If Not loaded Then Return
        phoneGeneration += 1
        challenge = Nothing
        verification = Nothing
        attempted = False
        unknownRequest = False
        code.Text = ""
    End Sub

    Private Sub EditNumber(sender As Object, e As EventArgs) Handles editPhone.Click
        If busy Then Return
        wizard.SelectedPage = LoginPage
        contact.Select()
    End Sub

    ''' <summary>
    ''' Runs on each timer tick and from SetBusy. For example, with retrySeconds 60 and 12.7 s
    ''' elapsed, floor gives 12 and 48 s are left. The button is enabled only at 0 and when not
    ''' busy, and its caption tells the user whether the next click continues, sends or resends.
    ''' </summary>
    Private Sub RefreshCountdown(sender As Object, e As EventArgs) Handles countdown.Tick
        If resend Is Nothing Then Return
        Dim left = Math.Max(0, retrySeconds - CInt(Math.Floor(resendClock.Elapsed.TotalSeconds)))
        resend.Enabled = Not busy AndAlso left = 0
        resend.Text = If(left > 0, "إعادة الإرسال بعد " & left & " ث", If(unknownRequest, "متابعة طلب الرمز", If(challenge Is Nothing, "إرسال الرمز", "إعادة إرسال الرمز")))
    End Sub

    ''' <summary>
    ''' If the number cannot be normalised, the destination label keeps its old text. Setting
    ''' retrySeconds to 0 makes the resend button usable right away so the user can send manually.
    ''' </summary>
    Private Sub PromptManualSend()
        Try
            ' The number is wrapped in Unicode isolate marks so that its digits and dashes keep
            ' left-to-right order inside the right-to-left label.
            destination.Text = "رقم الواتساب: " & ChrW(&H2066) & SilaCloudRuntime.NormalizeTrialPhonePreview(contact.Text, Convert.ToString(country.EditValue)) & ChrW(&H2069)
        Catch ex As ArgumentException
        End Try
        retrySeconds = 0
        resendClock.Restart()
        countdown.Start()
        SetStatus(status, "لم يُرسل رمز جديد تلقائيًا. اضغط «إرسال الرمز» لإرسال رمز إلى هذا الرقم.", 1)
        RefreshCountdown(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Works like AskInitialPassword, but any non-blank entry is accepted locally. The returned
    ''' value is trimmed; cancelling returns Nothing.
    ''' </summary>
    Friend Shared Function AskSupportPassword(owner As IWin32Window) As String
        Using form As New XtraForm()
            Using password As New TextEdit()
                form.Text = "سيلا ERP — كلمة مرور الدعم"
                form.IconOptions.Image = My.Resources.OS_png
                Dim root = New TableLayoutPanel() With {.Dock = DockStyle.Fill, .Padding = New Padding(16), .ColumnCount = 1, .RowCount = 4}
                root.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
                For Each height As Integer In {80, 44, -1, 44}
                    root.RowStyles.Add(New RowStyle(If(height < 0, SizeType.Percent, SizeType.Absolute), If(height < 0, 100, height)))
                Next
                root.Controls.Add(SilaEntryDialogLayout.Header("سبق استخدام التجربة على هذا الجهاز",
                                                               "أدخل كلمة مرور الدعم لفتح تجربة جديدة وإزالة الأثر السابق من الخادم", Nothing, Nothing), 0, 0)
                password.Properties.UseSystemPasswordChar = True
                password.Properties.MaxLength = 128
                password.Properties.AutoHeight = False
                password.Dock = DockStyle.Fill
                password.RightToLeft = RightToLeft.No
                password.Name = "SupportPassword"
                password.TabIndex = 0
                root.Controls.Add(password, 0, 1)

                Dim actions = New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 1, .RightToLeft = RightToLeft.Yes}
                actions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
                actions.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130))
                actions.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
                Dim confirm As New SimpleButton() With {.Name = "ConfirmSupportPassword", .Text = "متابعة التجهيز", .Dock = DockStyle.Fill, .TabIndex = 1}
                Dim cancel As New SimpleButton() With {.Text = "إلغاء", .Dock = DockStyle.Fill, .DialogResult = DialogResult.Cancel, .TabIndex = 2}
                AddHandler confirm.Click, Sub()
                                              If password.Text.Trim().Length = 0 Then password.Select() Else form.DialogResult = DialogResult.OK
                                          End Sub
                actions.Controls.Add(confirm, 0, 0)
                actions.Controls.Add(cancel, 1, 0)
                root.Controls.Add(actions, 0, 3)
                form.Controls.Add(root)
                form.AcceptButton = confirm
                form.CancelButton = cancel
                SilaEntryDialogLayout.Configure(form)
                SilaEntryDialogLayout.Primary(confirm)
                AddHandler form.Shown, Sub()
                                           password.Select()
                                       End Sub
                Return If(form.ShowDialog(owner) = DialogResult.OK, password.Text.Trim(), Nothing)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Setting e.Cancel stops the wizard's own cancel handling; the form is closed with Cancel
    ''' instead, so FormClosed discards the trial draft.
    ''' </summary>
    Private Sub CancelWizard(sender As Object, e As ComponentModel.CancelEventArgs) Handles wizard.CancelClick
        e.Cancel = True
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Overridable, so a subclass can replace the network call. The request carries the shared
    ''' context, the attempt id, the trimmed activity and the form's cancellation token.
    ''' </summary>
    Protected Overridable Function SendPhoneRequestAsync(number As String, attemptId As Guid) As Task(Of VelratoCloudTrialPhoneChallenge)
        Return SilaCloudRuntime.RequestTrialPhoneAsync(context, number, Convert.ToString(country.EditValue), cancellation.Token,
            activity.Text.Trim(), attemptId)
    End Function

    Protected Overridable Function VerifyPhoneRequestAsync(challengeId As Guid, digits As String) As Task(Of SilaCloudTrialPhoneProof)
        Return SilaCloudRuntime.VerifyTrialPhoneAsync(context, challengeId, digits, cancellation.Token)
    End Function

    ''' <summary>
    ''' The verified phone from the server result is used when there is one; otherwise the raw
    ''' contact text is sent. An empty password is passed as Nothing.
    ''' </summary>
    Protected Overridable Function StartTrialRequestAsync(setup As VelratoCloudCompanySetup) As Task
        Return SilaCloudRuntime.BeginTrialAsync(person.Text,
            If(verification Is Nothing, contact.Text, verification.Result.Phone), activity.Text,
            cancellation.Token, verification, If(companyPassword.Text.Length = 0, Nothing, companyPassword.Text), setup)
    End Function

    ''' <summary>
    ''' The activation dialog can release the device's trial claim. In that case provisioning is run
    ''' again, but only after Finally has cleared busy, because ProvisionAsync sets busy itself.
    ''' </summary>
    Private Async Sub ActivateSubscriptionClick(sender As Object, e As EventArgs) Handles activateSubscription.Click
        If busy Then Return
        SetBusy(True)
        Try
            If Await OpenPreparedCompanyActivationAsync() AndAlso Not IsDisposed AndAlso Not Disposing Then
                DialogResult = DialogResult.OK
            End If
        Catch ex As OperationCanceledException
        Catch ex As Exception
            ' The error goes to the status label of whichever page is showing, with the
            ' provisioning label as the fallback.
            Dim target As LabelControl = If(wizard.SelectedPage Is CompanyPage, companyStatus,
                                            If(wizard.SelectedPage Is LoginPage, loginStatus,
                                               If(wizard.SelectedPage Is PhonePage, status, progressStatus)))
            SetStatus(target, ex.Message, 2)
        Finally
            If Not IsDisposed AndAlso Not Disposing Then SetBusy(False)
        End Try
        If Me.trialReleased AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then
            Me.trialReleased = False
            Await ProvisionAsync()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a prepared company was bound and frmActivate ended with OK. The
    ''' accounts dialog comes first. Any change to the binding discards the phone context. After it,
    ''' the cloud profile is refreshed, and only companies that pass CanSelectActivationCompany are
    ''' offered.
    ''' </summary>
    Protected Overridable Async Function OpenPreparedCompanyActivationAsync() As Task(Of Boolean)
        Using activation As New FrmCloudAccounts()
            activation.Text = "تفعيل النسخة — ربط الشركة المجهزة"
            Dim result = activation.ShowDialog(Me)
            If activation.TrialReleased Then
                Me.trialReleased = True
                Return False
            End If
            If activation.BindingChanged Then
                Me.context = Nothing
                InvalidatePhone(Me, EventArgs.Empty)
            End If
            If result <> DialogResult.OK Then Return False
        End Using
        ' A successful binding can change the account, so the phone context and any verification
        ' tied to the old one are dropped before the profile refresh.
        Me.context = Nothing
        InvalidatePhone(Me, EventArgs.Empty)
        Await SilaCloudRuntime.RefreshAsync(cancellation.Token)
        cancellation.Token.ThrowIfCancellationRequested()
        If Not SilaCloudRuntime.IsOnline OrElse Not SilaCloudRuntime.IsReady Then Return False
        ' The tenant and activation version are captured before the chooser opens, because the
        ' runtime may change while the modal chooser is open.
        Dim tenantId = SilaCloudRuntime.Profile.TenantId
        Dim version = SilaCloudRuntime.ActivationContextVersion
        Dim choices = SilaCloudRuntime.Profile.Companies.
            Where(Function(c) CanSelectActivationCompany(c, SilaCloudRuntime.TrustedCloudUtc)).ToList()
        If choices.Count = 0 Then Throw New InvalidOperationException(
            "لا توجد شركة جاهزة للتفعيل في هذا الحساب. اطلب من الدعم تجهيز الشركة الجديدة وإصدار رمز ربطها؛ " &
            "لا تحتاج إلى إعادة تثبيت البرنامج.")
        Using dialog As New XtraForm(), choiceList As New ListBoxControl(), layout As New TableLayoutPanel()
            dialog.Text = "اختر الشركة لتفعيل النسخة"
            dialog.IconOptions.Image = My.Resources.OS_png
            dialog.ClientSize = New System.Drawing.Size(480, 290)
            dialog.StartPosition = FormStartPosition.CenterParent
            dialog.RightToLeft = RightToLeft.Yes
            layout.Dock = DockStyle.Fill
            layout.Padding = New Padding(12)
            layout.ColumnCount = 2
            layout.RowCount = 2
            layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
            layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
            layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
            layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 44F))
            choiceList.Dock = DockStyle.Fill
            choiceList.DataSource = choices
            choiceList.DisplayMember = "CompanyName"
            ' Nothing is preselected, so OK stays disabled until the user picks a company.
            choiceList.SelectedIndex = -1
            layout.Controls.Add(choiceList, 0, 0)
            layout.SetColumnSpan(choiceList, 2)

            Dim ok As New SimpleButton() With {.Text = "تفعيل النسخة", .Dock = DockStyle.Fill, .Enabled = False,
                                               .DialogResult = DialogResult.OK},
                cancel As New SimpleButton() With {.Text = "إلغاء", .Dock = DockStyle.Fill,
                                                   .DialogResult = DialogResult.Cancel}
            AddHandler choiceList.SelectedIndexChanged, Sub() ok.Enabled = choiceList.SelectedIndex >= 0
            layout.Controls.Add(ok, 0, 1)
            layout.Controls.Add(cancel, 1, 1)
            dialog.Controls.Add(layout)
            dialog.AcceptButton = ok
            dialog.CancelButton = cancel
            If dialog.ShowDialog(Me) <> DialogResult.OK OrElse choiceList.SelectedIndex < 0 Then Return False
            Dim selectedCompany = TryCast(choiceList.SelectedItem, SilaCloudCompany)
            If selectedCompany Is Nothing Then Return False
            ' The account is checked again after the chooser closes, and a changed tenant or
            ' version rejects the choice rather than activating against the wrong account.
            If Not SilaCloudRuntime.IsReady OrElse Not SilaCloudRuntime.IsOnline OrElse
               SilaCloudRuntime.Profile.TenantId <> tenantId OrElse
               SilaCloudRuntime.ActivationContextVersion <> version Then
                Throw New InvalidOperationException("تغير الحساب؛ أعد اختيار الشركة للتفعيل.")
            End If
            Dim selectedCompanyId = selectedCompany.CompanyId

            ' The company is looked up again by id in the current profile, so the readiness check
            ' uses fresh data rather than the object shown in the list.
            selectedCompany = SilaCloudRuntime.Profile.Companies.SingleOrDefault(
                Function(c) c.CompanyId = selectedCompanyId)
            If Not CanSelectActivationCompany(selectedCompany, SilaCloudRuntime.TrustedCloudUtc) Then
                Throw New InvalidOperationException("الشركة غير جاهزة للتفعيل. حدّث الحساب ثم أعد المحاولة.")
            End If
            Using activation = New frmActivate(selectedCompany)
                Return activation.ShowDialog(Me) = DialogResult.OK
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Marking e as handled takes over navigation: each page validates itself and sets the next
    ''' page. A resumed pending trial skips the phone page and goes straight to provisioning.
    ''' </summary>
    Private Async Sub NextStep(sender As Object, e As WizardCommandButtonClickEventArgs) Handles wizard.NextClick
        e.Handled = True
        If busy Then Return
        Try
            If e.Page Is CompanyPage Then
                SelectedSetup()
                companyStatus.Text = ""
                wizard.SelectedPage = LoginPage
            ElseIf e.Page Is LoginPage Then
                ValidateLogin()
                loginStatus.Text = ""
                If SilaCloudRuntime.PendingTrial Then
                    wizard.SelectedPage = ProvisionPage
                    Await ProvisionAsync()
                Else
                    ' The company page is checked again here because its fields can change after
                    ' the user has moved past it.
                    SelectedSetup()
                    wizard.SelectedPage = PhonePage
                    ' Only the first arrival sends a code automatically; if a send is already
                    ' recorded, nothing is sent, and later arrivals without one only prompt for a
                    ' manual send.
                    If Not attempted Then
                        If autoSent Then
                            PromptManualSend()
                        Else
                            autoSent = True
                            Await SendAsync(False)
                        End If
                    End If
                End If
            ElseIf e.Page Is PhonePage Then
                Await VerifyAsync()
            End If
        Catch ex As Exception
            SetStatus(If(e.Page Is LoginPage, loginStatus, If(e.Page Is CompanyPage, companyStatus, status)), ex.Message, 2)
        End Try
    End Sub

    Private Async Sub ResendClick(sender As Object, e As EventArgs) Handles resend.Click
        If Not resend.Enabled Then Return
        ' After an unknown outcome, fresh is False, so the same attempt is continued rather than a
        ' second code being requested.
        Await SendAsync(Not unknownRequest)
    End Sub

    ''' <summary>
    ''' The call is skipped while busy, or when a send was already made and this call is neither
    ''' fresh nor continuing an unknown one. attempted is set before the network call, so a failed
    ''' send still counts. The 60 s wait applies while the request is running and is then replaced
    ''' by the server's RetryAfterSeconds, with negative values raised to 0.
    ''' </summary>
    Private Async Function SendAsync(fresh As Boolean) As Task
        If busy OrElse (attempted AndAlso Not fresh AndAlso Not unknownRequest) Then Return
        SetBusy(True)
        Dim generation = phoneGeneration
        Try
            Dim number = SilaCloudRuntime.NormalizeTrialPhonePreview(contact.Text, Convert.ToString(country.EditValue))
            destination.Text = "رقم الواتساب: " & ChrW(&H2066) & number & ChrW(&H2069)
            If context Is Nothing Then context = SilaCloudRuntime.CreateTrialPhoneContext()
            Dim attemptId = SilaCloudRuntime.TrialSendAttempt(number, activity.Text.Trim(), fresh)
            attempted = True
            SetStatus(status, "جارٍ طلب رمز التحقق…", 1)
            retrySeconds = 60
            resendClock.Restart()
            countdown.Start()
            Dim result = Await SendPhoneRequestAsync(number, attemptId)
            ' A reply for a number that has since changed, or one that arrives after close, is
            ' dropped without touching the UI.
            If IsDisposed OrElse generation <> phoneGeneration Then Return
            challenge = result
            unknownRequest = False
            retrySeconds = Math.Max(0, result.RetryAfterSeconds)
            resendClock.Restart()
            SetStatus(status,
                If(result.SendState = "Accepted", "تم قبول طلب الإرسال. أدخل الرمز عند وصوله إلى الواتساب.",
                If(result.SendState = "Failed", "تعذر إرسال الرمز. أعد المحاولة بعد المهلة.",
                   "لم يتأكد الإرسال. يمكنك إدخال الرمز إذا وصلك، أو إعادة المحاولة بعد المهلة.")),
                If(result.SendState = "Failed", 2, 1))
            code.Select()
        Catch ex As OperationCanceledException
            If Not IsDisposed Then unknownRequest = True
        Catch ex As Exception
            unknownRequest = True
            ' SERVICE_UNAVAILABLE is shown as a warning; any other server code is shown as an
            ' error. A rate-limit reply sets the wait to 900 s (15 × 60).
            Dim serverRejected = TypeOf ex Is SilaCloudRequestException AndAlso
                DirectCast(ex, SilaCloudRequestException).ServerCode <> "SERVICE_UNAVAILABLE"
            If TypeOf ex Is SilaCloudRequestException AndAlso
               DirectCast(ex, SilaCloudRequestException).ServerCode = "TRIAL_PHONE_RATE_LIMIT" Then retrySeconds = 15 * 60
            SetStatus(status, ex.Message & " يمكنك متابعة الطلب نفسه دون إرسال مكرر.", If(serverRejected, 2, 1))
        Finally
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Function

    ''' <summary>
    ''' Keeps only the decimal digits from the typed code and turns each into its ASCII digit. For
    ''' example, Arabic-Indic "١٢٣ 456" becomes "123456". Exactly six digits are required before the
    ''' server is called.
    ''' </summary>
    Private Async Function VerifyAsync() As Task
        If challenge Is Nothing Then
            SetStatus(status, "تابع طلب الرمز أولًا.", 2)
            Return
        End If
        Dim digits As New System.Text.StringBuilder()
        Dim text = Me.code.Text
        Dim index As Integer
        While index < text.Length
            Dim value As Integer = CharUnicodeInfo.GetDecimalDigitValue(text(index))
            If value >= 0 Then digits.Append(ChrW(48 + value))
            index += 1
        End While
        If digits.Length <> 6 Then
            SetStatus(status, "أدخل رمز التحقق المكوّن من 6 أرقام.", 2)
            Return
        End If
        SetBusy(True)
        Dim result As SilaCloudTrialPhoneProof
        Try
            result = Await VerifyPhoneRequestAsync(challenge.ChallengeId, digits.ToString())
            If IsDisposed Then Return
            ' The verification keeps the context it was made under, and StartTrialRequestAsync
            ' sends both to the server.
            verification = New SilaCloudTrialVerification() With {.Context = context, .Result = result}
            SetStatus(status, "تم التحقق من رقم الواتساب.", 0)
        Catch ex As OperationCanceledException
            Return
        Catch ex As Exception
            SetStatus(status, ex.Message, 2)
            Return
        Finally
            If Not IsDisposed Then SetBusy(False)
        End Try
        ' Provisioning starts only after a successful verification and after Finally has cleared
        ' busy; the failure and cancel paths return before reaching here.
        wizard.SelectedPage = ProvisionPage
        Await ProvisionAsync()
    End Function

    ''' <summary>
    ''' When a previous claim has blocked the trial, a support password must first release it. A
    ''' False result from the release only posts a notice, and provisioning is tried anyway.
    ''' claimBlocked is cleared only when the release call completes without throwing.
    ''' </summary>
    Private Async Sub FinishStep(sender As Object, e As ComponentModel.CancelEventArgs) Handles wizard.FinishClick
        e.Cancel = True
        If busy Then Return
        Dim initialPassword As String = Nothing
        If claimBlocked Then
            initialPassword = AskSupportPassword(Me)
            If initialPassword Is Nothing Then Return
            SetBusy(True)
            Try
                Using prepareHold = SilaCloudRuntime.BeginActivationInteraction(Me)
                    If Not Await SilaCloudRuntime.ReleaseTrialClaimAsync(initialPassword, cancellation.Token) Then
                        SetStatus(progressStatus, "لم يعد لهذا الجهاز حجز تجربة سابق؛ تتم إعادة المحاولة.", 1)
                    End If
                End Using
                claimBlocked = False
            Catch ex As OperationCanceledException
                Return
            Catch ex As Exception
                SetStatus(progressStatus, ex.Message, 2)
                Return
            Finally
                If Not IsDisposed Then SetBusy(False)
            End Try
        End If
        Await ProvisionAsync()
    End Sub

    ''' <summary>
    ''' A pending trial sends no setup, while a new trial sends the validated company setup. Success
    ''' closes the form with OK. Known server codes each lead to their own recovery: the
    ''' claim-release path, the activation hint, a return to the password page, or a new phone
    ''' verification.
    ''' </summary>
    Private Async Function ProvisionAsync() As Task
        SetBusy(True)
        progress.Properties.Stopped = False
        SetStatus(progressStatus, "جارٍ تجهيز شركتك. سيُفتح اختيار الشركات عند اكتمال التجهيز.", 1)
        Dim setup As VelratoCloudCompanySetup = Nothing
        Try
            setup = If(SilaCloudRuntime.PendingTrial, Nothing, SelectedSetup())
            ' The activation-interaction hold from BeginActivationInteraction is kept for the
            ' whole request and released when the Using block ends.
            Using prepareHold = SilaCloudRuntime.BeginActivationInteraction(Me)
                Await StartTrialRequestAsync(setup)
            End Using
            If Not IsDisposed Then DialogResult = DialogResult.OK
        Catch ex As OperationCanceledException
            Return
        Catch ex As SilaCloudRequestException When ex.ServerCode = "TRIAL_ALREADY_CLAIMED"
            claimBlocked = True
            SetStatus(progressStatus,
                      "سبق استخدام التجربة المجانية على هذا الجهاز. اضغط «متابعة التجهيز» وأدخل كلمة مرور " &
                      "الدعم لفتح تجربة جديدة وإزالة الأثر السابق، أو «تفعيل النسخة» لربط الشركة التي جهزها" &
                      " الدعم، دون إعادة تثبيت البرنامج.", 1)
        Catch ex As SilaCloudRequestException When ex.ServerCode = "TRIAL_PURGED"
            SetStatus(progressStatus,
                      "حُذفت الشركة التجريبية السابقة. يستطيع الدعم تجهيز شركة فارغة؛ اضغط «تفعيل النسخة» " &
                      "لربطها ثم تفعيل اشتراكك.", 1)
        Catch ex As SilaCloudRequestException When ex.ServerCode = "INITIAL_PASSWORD_REQUIRED" OrElse
                                                   ex.ServerCode = "INITIAL_PASSWORD_INVALID"
            If IsDisposed OrElse Disposing Then Return
            wizard.SelectedPage = LoginPage
            SetStatus(loginStatus, "أدخل كلمة المرور لاستكمال طلب شركتك المحفوظ.", 2)
        Catch ex As SilaCloudRequestException When ex.ServerCode = "TRIAL_PHONE_VERIFICATION_REQUIRED"
            If IsDisposed OrElse Disposing Then Return
            context = SilaCloudRuntime.CreateTrialPhoneContext()
            attempted = False
            verification = Nothing
            wizard.SelectedPage = PhonePage
            PromptManualSend()
        Catch ex As Exception
            SetStatus(progressStatus, ex.Message, 2)
        Finally
            ' Whatever the outcome, the progress animation stops and navigation is enabled again,
            ' unless the form has already been disposed.
            If Not IsDisposed Then
                progress.Properties.Stopped = True
                SetBusy(False)
            End If
        End Try
    End Function

End Class
