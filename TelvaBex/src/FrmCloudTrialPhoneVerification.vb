' Dialog that checks a WhatsApp number for a cloud trial: it confirms the normalized number with
' the user, asks SilaCloudRuntime to send a code, and then checks the six-digit code the user
' types. The challenge field links the two steps. It is set only after a send succeeds, cleared by
' any edit to the number or country, and the Verify button works only while it is set. The busy
' flag blocks re-entry and keeps the countdown timer from changing buttons during a request. On
' close, pending requests are cancelled through the shared token.
Imports System.Globalization
Imports System.Text
Imports System.Threading
Imports DevExpress.XtraEditors

Public Class FrmCloudTrialPhoneVerification
    Inherits XtraForm

    Private ReadOnly context As VelratoCloudTrialPhoneContext
    Private ReadOnly trialCompanyName As String
    ''' <summary>
    ''' One token serves both async calls; StopOnClose cancels it, so a request still pending when
    ''' the form closes ends as OperationCanceledException.
    ''' </summary>
    Private ReadOnly cancellation As New CancellationTokenSource()

    Private challenge As VelratoCloudTrialPhoneChallenge
    Private ReadOnly resendClock As New Stopwatch()
    ''' <summary>
    ''' Resend delay in seconds. It resets to 60 on each send and is raised only if the server asks
    ''' for more: 90 gives 90, 30 stays 60.
    ''' </summary>
    Private retrySeconds As Integer = 60
    Private busy As Boolean

    Public Property Verification As SilaCloudTrialVerification

    Public Sub New(number As String, request As VelratoCloudTrialPhoneContext)
        Me.New(number, request, Nothing)
    End Sub

    Public Sub New(number As String, request As VelratoCloudTrialPhoneContext, activityName As String)
        InitializeComponent()
        context = request
        trialCompanyName = activityName
        phone.Text = number
        AddHandler FormClosed, AddressOf StopOnClose
    End Sub

    Private Sub NumberChanged(sender As Object, e As EventArgs) Handles phone.TextChanged,
        country.EditValueChanged
        ' Returns early while any of these controls is still Nothing, for example while the form
        ' is being built.
        If phone Is Nothing OrElse code Is Nothing OrElse status Is Nothing OrElse VerifyButton Is Nothing Then Return
        ' Drops the old challenge so a code cannot be verified against a number other than the one
        ' it was sent to.
        challenge = Nothing
        VerifyButton.Enabled = False
        code.Text = String.Empty
        status.Text = "راجع رقم الواتساب والدولة ثم أرسل رمز التحقق."
    End Sub

    Private Sub UpdateCountdown(sender As Object, e As EventArgs) Handles countdown.Tick
        ' Skipped while busy; otherwise the tick would re-enable the Send button during a request.
        If busy Then Return
        ' If 60 seconds are allowed and 45.6 have passed, CInt rounds to 46 and 14 remain. Past
        ' 60, Max clamps the result to 0. Before any send the clock is stopped, so the wait is 0.
        Dim wait = If(resendClock.IsRunning, Math.Max(0, retrySeconds - CInt(resendClock.Elapsed.TotalSeconds)), 0)
        SendButton.Enabled = wait = 0
        SendButton.Text = If(wait = 0,
                               "إرسال رمز التحقق",
                               "إعادة الإرسال بعد " & wait.ToString() & " ثانية")
    End Sub

    Private Sub SetBusy(value As Boolean)
        busy = value
        phone.Properties.ReadOnly = value
        country.Enabled = Not value
        code.Properties.ReadOnly = value
        SendButton.Enabled = Not value
        VerifyButton.Enabled = Not value AndAlso challenge IsNot Nothing

        ' Recomputes the countdown so the Send button follows it, rather than being simply
        ' re-enabled.
        If Not value Then UpdateCountdown(Nothing, EventArgs.Empty)
    End Sub

    Private Async Sub SendCode(sender As Object, e As EventArgs) Handles SendButton.Click
        If busy Then Return
        SetBusy(True)

        Try
            Dim normalized = SilaCloudRuntime.NormalizeTrialPhonePreview(phone.Text, Convert.ToString(country.EditValue))

            ' Declining returns through Finally, which still clears busy.
            If XtraMessageBox.Show(Me,
                                   "إرسال رمز التحقق إلى رقم الواتساب:" & vbCrLf &
                                   normalized,
                                   "تأكيد الرقم",
                                   MessageBoxButtons.YesNo,
                                   MessageBoxIcon.Question,
                                   MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return

            challenge = Nothing
            code.Text = String.Empty
            phone.Text = normalized
            retrySeconds = 60
            ' The clock starts before the request, so the resend delay applies even when the send
            ' fails.
            resendClock.Restart()
            countdown.Start()

            Dim result = Await SilaCloudRuntime.RequestTrialPhoneAsync(context,
                                                                        phone.Text,
                                                                        Convert.ToString(country.EditValue),
                                                                        cancellation.Token,
                                                                        trialCompanyName,
                                                                        Nothing)
            ' The form may have been closed and disposed during the await.
            If IsDisposed Then Return

            phone.Text = result.Phone
            challenge = result
            retrySeconds = Math.Max(60, result.RetryAfterSeconds)
            ' Only SendState "Accepted" counts as sent. Any other state still keeps the challenge,
            ' so a code that arrives can be entered.
            status.Text = (If(result.SendState = "Accepted",
                               "أُرسل الطلب إلى واتساب: ",
                               "لم يتأكد الإرسال؛ إن وصلك الرمز أدخله: ")) & result.Phone & vbCrLf &
                          "الرمز صالح لمدة 5 دقائق."
            code.Select()
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If Not IsDisposed Then
                status.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex,
                                                                            "FrmCloudTrialPhoneVerification.SendCode",
                                                                            ex.Message)
            End If
        Finally
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Sub

    Private Async Sub VerifyCode(sender As Object, e As EventArgs) Handles VerifyButton.Click
        If busy OrElse challenge Is Nothing Then Return

        Dim digits As New StringBuilder()
        ' GetDecimalDigitValue accepts decimal digits from any script, and each is mapped to
        ' ASCII: Arabic-Indic three gives value 3, and 48 + 3 gives '3'. Inner spaces or letters
        ' return -1 and are rejected; Trim only strips the ends.
        For Each character In code.Text.Trim()
            Dim value = CharUnicodeInfo.GetDecimalDigitValue(character)
            If value < 0 Then
                status.Text = "أدخل رمز التحقق المكوّن من 6 أرقام."
                Return
            End If
            digits.Append(ChrW(48 + value))
        Next
        If digits.Length <> 6 Then
            status.Text = "أدخل رمز التحقق المكوّن من 6 أرقام."
            Return
        End If

        SetBusy(True)

        Try
            Dim proof = Await SilaCloudRuntime.VerifyTrialPhoneAsync(context,
                                                                       challenge.ChallengeId,
                                                                       digits.ToString(),
                                                                       cancellation.Token)
            If IsDisposed Then Return

            ' Verification is filled in before DialogResult is set. Setting DialogResult closes a
            ' modal dialog, so the caller can read Verification once ShowDialog returns OK.
            Verification = New SilaCloudTrialVerification With {.Context = context, .Result = proof}
            DialogResult = DialogResult.OK
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If Not IsDisposed Then
                status.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex,
                                                                            "FrmCloudTrialPhoneVerification.VerifyCode",
                                                                            ex.Message)
            End If
        Finally
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Attached to FormClosed in the constructor; stops the ticking countdown and aborts any
    ''' pending send or verify.
    ''' </summary>
    Private Sub StopOnClose()
        countdown.Stop()
        cancellation.Cancel()
    End Sub
End Class
