' Runs a manual update check on a background worker while this form serves as a waiting window,
' then reports or offers the result on the UI thread. DoWork takes one of three paths: the public
' channel for Sila team administrators, a licensed check for other Sila installs after the
' optional license hook, or else a plain version number fetched over HTTPS and compared with
' TelvaBexVersion. The outcome travels in an UpdateCheckResult through e.Result.
' RunWorkerCompleted then shows an error, an offer followed by a download, or a no-update notice,
' and always closes the form so the caller's ShowDialog returns.
Imports DevExpress.XtraEditors
Imports System.IO
Imports System.Net
Imports System.ComponentModel

Public Class FrmCheckUpdate
    ''' <summary>
    ''' Carries the worker's outcome to the UI thread; a non-blank ErrorMessage takes precedence
    ''' over every other field when completion reads it.
    ''' </summary>
    Private Class UpdateCheckResult
        Public Property IsUpdateAvailable As Boolean
        Public Property AvailableVersion As Version
        Public Property Offer As SilaClientUpdateOffer
        Public Property ErrorMessage As String
    End Class

    ''' <summary>
    ''' Optional hook invoked on the worker thread before the licensed check; returning False stops
    ''' the check with an error, and leaving it Nothing skips the step.
    ''' </summary>
    Public Property PrepareLicenseForCheck As Func(Of Boolean)

    ''' <summary>
    ''' DoWork never reads CancellationPending, so when the worker is busy the cancel request does
    ''' not stop the running check, which still reports through RunWorkerCompleted.
    ''' </summary>
    Private Sub Frm_CheckUpdate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If BackgroundWorker1.IsBusy Then
            BackgroundWorker1.CancelAsync()
        Else
            BackgroundWorker1.RunWorkerAsync()
        End If
    End Sub

    Private Sub BackgroundWorker1_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim result As New UpdateCheckResult()
        Try
            ' Team administrators skip the license hook; a channel answer without an offer sets no
            ' error and so leads to the no-update branch.
            If SilaUpdateProductPolicy.IsSilaProduct() AndAlso VelratoClientUpdateChecker.IsVelratoTeamAdministrator() Then
                Dim versionContent As SilaClientUpdateOffer = VelratoClientUpdateChecker.CheckPublicChannel()
                If versionContent Is Nothing Then
                    result.ErrorMessage = "تعذر قراءة قناة التحديث. تحقق من الاتصال ثم أعد المحاولة."
                ElseIf versionContent.IsOffer Then
                    Dim velratoTeamVersion As Version = Nothing
                    ' A version that fails to parse leaves Nothing, yet the offer is still marked
                    ' available; the version is only passed on as FrmDownload's ExpectedVersion.
                    Version.TryParse(versionContent.Version, velratoTeamVersion)
                    result.IsUpdateAvailable = True
                    result.AvailableVersion = velratoTeamVersion
                    result.Offer = versionContent
                End If
                e.Result = result
                Return
            End If

            If SilaUpdateProductPolicy.IsSilaProduct() Then
                If PrepareLicenseForCheck IsNot Nothing AndAlso Not PrepareLicenseForCheck.Invoke() Then
                    result.ErrorMessage = "تعذر التحقق من اشتراك الشركة. تحقق من الاتصال والتفعيل ثم أعد المحاولة."
                    e.Result = result
                    Return
                End If

                Dim versionContent As SilaClientUpdateOffer = VelratoClientUpdateChecker.CheckNow()
                If versionContent Is Nothing Then
                    result.ErrorMessage = "تعذر الاتصال بمركز التحديث. تحقق من الاتصال ثم أعد المحاولة."
                ElseIf versionContent.ResultCode = "NOT_ELIGIBLE" Then
                    result.ErrorMessage = "التحديث متاح لاشتراكات أطلس الفعالة على مركز التفعيل الجديد."
                End If
                If versionContent IsNot Nothing AndAlso versionContent.IsOffer Then
                    Dim velratoVersion As Version = Nothing
                    Version.TryParse(versionContent.Version, velratoVersion)
                    result.IsUpdateAvailable = True
                    result.AvailableVersion = velratoVersion
                    result.Offer = versionContent
                End If
                e.Result = result
                Return
            End If

            ' The update server's host is the UpdateServerHost setting of App.config where it is set.
            Dim versionRequest As HttpWebRequest = CType(WebRequest.Create("https://" & If(System.Configuration.ConfigurationManager.AppSettings("UpdateServerHost"), "updates.example") & "/VersionNumber.txt"), HttpWebRequest)
            ' Both limits are 15 seconds; a timeout throws a WebException that the Catch turns
            ' into ErrorMessage.
            versionRequest.Timeout = 15000
            versionRequest.ReadWriteTimeout = 15000
            Dim versionString As String
            Using versionResponse As HttpWebResponse = CType(versionRequest.GetResponse(), HttpWebResponse)
                Using versionStream As StreamReader = New StreamReader(versionResponse.GetResponseStream())
                    versionString = versionStream.ReadToEnd().Trim()
                End Using
            End Using
            Dim online As Version = Nothing
            Dim current As Version = Nothing
            ' Version comparison counts missing parts as lower, so online "2.0" against current
            ' "2.0.0" is not newer, while "2.1.0" against "2.0.9" is.
            If Not Version.TryParse(versionString, online) OrElse Not Version.TryParse(TelvaBexVersion, current) Then
                Throw New InvalidDataException("تعذر قراءة رقم إصدار التحديث.")
            End If
            result.IsUpdateAvailable = online.CompareTo(current) > 0
            result.AvailableVersion = online
        Catch ex As Exception
            result.ErrorMessage = ex.Message
        End Try
        ' Only the plain version path reaches this line; the Sila paths set e.Result and return
        ' early.
        e.Result = result
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' The waiting window is hidden before any message or dialog, but it stays the owner of
        ' those dialogs. It is closed, not disposed, so that its ShowDialog ends and enables the
        ' owner again; the caller disposes it.
        Me.Hide()
        If e.Cancelled Then
            Me.Close()
        ElseIf e.Error IsNot Nothing Then
            ' Only the exception's type name is logged, not its message.
            Trace.TraceWarning("Manual update check failed. ErrorType=" & e.Error.GetType().FullName)
            Me.Close()
        Else
            Dim result As UpdateCheckResult = TryCast(e.Result, UpdateCheckResult)
            If result Is Nothing OrElse Not String.IsNullOrWhiteSpace(result.ErrorMessage) Then
                Trace.TraceWarning("Manual update check was unavailable.")
                ' The box is parented on the owner when there is one, since this form is hidden;
                ' one generic text covers every failure, including ErrorMessage contents.
                XtraMessageBox.Show(TryCast(If(Me.Owner, Me), IWin32Window), "تعذر إكمال فحص التحديث. تحقق من الاتصال ومن تفعيل اشتراك الشركة على المركز الجديد ثم أعد المحاولة.", "تحديث النظام", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.Close()
                Return
            End If
            If result.IsUpdateAvailable Then
                ' With an offer the user confirms in FrmUpdateOffer before FrmDownload receives
                ' it; the plain version path opens the download directly with only the expected
                ' version.
                If result.Offer IsNot Nothing Then
                    Using frm As New FrmUpdateOffer(result.Offer)
                        VelratoFormPlacement.CenterOnOwner(frm, Me, False)
                        If frm.ShowDialog(Me) = DialogResult.OK Then
                            Using frmDownload As New FrmDownload With {.Offer = result.Offer, .ExpectedVersion = result.AvailableVersion}
                                VelratoFormPlacement.CenterOnOwner(frmDownload, Me, False)
                                frmDownload.ShowDialog(Me)
                            End Using
                        End If
                    End Using
                Else
                    Using frmDownload As New FrmDownload With {.ExpectedVersion = result.AvailableVersion}
                        frmDownload.ShowDialog(Me)
                    End Using
                End If
            Else
                ' Only Sila installs see the no-update notice; others close with just the trace
                ' entry.
                If SilaUpdateProductPolicy.IsSilaProduct() Then
                    XtraMessageBox.Show(Me, "لا يوجد تحديث جديد.", "تحديث نظام أطلس", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Trace.TraceInformation("Manual update check completed without a newer release. AvailableVersion=" & If(result.AvailableVersion Is Nothing, "UNKNOWN", result.AvailableVersion.ToString()))
            End If

            Me.Close()
        End If
    End Sub

End Class
