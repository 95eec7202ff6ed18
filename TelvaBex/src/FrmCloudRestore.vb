' Runs a cloud restore of a local SQL Server .bak backup into the chosen company through
' SilaCloudRestoreAdminClient. Choosing a file prepares a draft. ContinueRestoreAsync then starts
' the request, retries it if it failed, uploads it when the server reports Uploading, and polls
' with FollowAsync. When the request reaches AwaitingConfirmation, the user must confirm before
' ConfirmAsync runs and polling resumes. The busy flag lets only one click-driven operation run at
' a time. The info field holds the latest server state, which drives the buttons and the status
' text.
Imports DevExpress.XtraEditors

Public Class FrmCloudRestore
    Inherits XtraForm

    ''' <summary>
    ''' Cancelled when the form closes, so pending delays and client calls end with
    ''' OperationCanceledException, which every handler swallows silently.
    ''' </summary>
    Private ReadOnly cancellation As New Threading.CancellationTokenSource
    Private ReadOnly client As SilaCloudRestoreAdminClient
    ''' <summary>
    ''' Set from a saved request when the form is shown, so an earlier restore can be resumed; its
    ''' RequestId is used for retry and status polling.
    ''' </summary>
    Private draft As SilaCloudRestoreDraft
    Private info As SilaCloudRestoreInfo
    Private busy As Boolean

    ''' <summary>
    ''' True only if the last known server state is Completed, so a caller can check the outcome
    ''' after the form closes.
    ''' </summary>
    Public ReadOnly Property Completed As Boolean
        Get
            Return info IsNot Nothing AndAlso info.State = "Completed"
        End Get
    End Property

    Public Sub New(company As SilaCloudCompany)
        InitializeComponent()
        If company Is Nothing Then
            Throw New InvalidOperationException("اختر الشركة أولًا.")
        End If
        client = New SilaCloudRestoreAdminClient(company.CompanyId)
        target.Text = "الشركة الحالية: " & company.CompanyName
        AddHandler FormClosed, Sub() cancellation.Cancel()
    End Sub

    Private Sub FormShown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            ' Failures from the admin check or from loading the draft only appear in the status
            ' label; the form stays open.
            client.RequireAdministration()
            draft = client.LoadDraft()
            If draft IsNot Nothing Then
                fileName.Text = draft.FileName
                Message("يوجد طلب محفوظ. اضغط متابعة لعرض حالته أو استئنافه.", False)
            End If
        Catch ex As Exception
            Message(ex.Message, True)
        End Try
    End Sub

    Private Sub Message(value As String, failed As Boolean)
        ' Async continuations can resume after the form has closed, so updates to a disposed form
        ' are skipped.
        If IsDisposed OrElse Disposing Then Return
        status.Text = value
        ' Error colour follows the background: brightness below 0.5 (a dark theme) gives Salmon,
        ' otherwise Firebrick; normal messages use the form's ForeColor.
        status.Appearance.ForeColor = If(failed,
            If(BackColor.GetBrightness() < 0.5F, Color.Salmon, Color.Firebrick),
            ForeColor)
        status.Appearance.Options.UseForeColor = True
    End Sub

    Private Sub SetBusy(value As Boolean)
        busy = value
        If IsDisposed Then Return
        choose.Enabled = Not value
        run.Enabled = Not value
        ' Confirm is enabled only when the form is idle and the server is waiting for
        ' confirmation.
        confirm.Enabled = Not value AndAlso info IsNot Nothing AndAlso info.State = "AwaitingConfirmation"
    End Sub

    Private Sub DisplayState()
        If IsDisposed OrElse info Is Nothing Then Return
        ' With no source title, the preview is cleared rather than showing partial labels.
        preview.Text = If(String.IsNullOrWhiteSpace(info.SourceTitle), "",
            "النشاط داخل النسخة: " & info.SourceTitle & Environment.NewLine &
            "تاريخ النسخة: " & info.SourceBackupDate & Environment.NewLine &
            "ستُستعاد إلى: " & info.TargetTitle)

        Select Case info.State
            Case "AwaitingConfirmation"
                Message("راجع المصدر والشركة المستهدفة، ثم اضغط استعادة النسخة.", False)
            Case "Completed"
                Message("اكتملت الاستعادة. أعد فتح سيلا وادخل بأحد مستخدمي النسخة المستعادة.", False)
                ' Replaces the colour Message just set with a green chosen by background
                ' brightness.
                status.Appearance.ForeColor = If(BackColor.GetBrightness() < 0.5F, Color.LightGreen, Color.DarkGreen)
            Case "RolledBack"
                Message("تعذرت الاستعادة؛ أُعيدت نسخة الأمان للشركة. راجع الدعم قبل إعادة المحاولة.", True)
            Case "Failed"
                Message(SilaCloudRestoreAdminClient.FriendlyError(info.ErrorCode), True)
            Case "Cancelled"
                Message("انتهى طلب الاستعادة. اختر النسخة لبدء طلب جديد.", True)
            Case "Uploading"
                Message("جارٍ رفع النسخة إلى السيرفر…", False)
            Case "Staging"
                Message("جارٍ فحص النسخة قبل الاستبدال…", False)
            Case "RestoringSafety"
                Message("جارٍ إرجاع نسخة الأمان. تبقى الشركة في الصيانة حتى اكتمال الفحص.", True)
            ' Any state not listed is treated as a restore still in progress.
            Case Else
                Message("جارٍ تجهيز نسخة الأمان واستعادة بيانات الشركة… يمكنك إغلاق هذه الشاشة ومتابعة الطلب لاحقًا.", False)
        End Select
    End Sub

    Private Async Sub ChooseClick(sender As Object, e As EventArgs) Handles choose.Click
        If busy Then Return
        Dim loaded = False
        Try
            client.RequireAdministration()
            Using dialog As New OpenFileDialog
                dialog.Filter = "SQL Server Backup (*.bak)|*.bak"
                dialog.Title = "اختيار النسخة من الجهاز"
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                SetBusy(True)
                Message("جارٍ قراءة النسخة…", False)
                draft = Await client.PrepareAsync(dialog.FileName, cancellation.Token)
                If IsDisposed Then Return
                ' Clears the previous request state so an old preview or confirm button does not
                ' carry over to the new file.
                info = Nothing
                fileName.Text = draft.FileName
                preview.Text = ""
                loaded = True
                Message("النسخة جاهزة للرفع والفحص.", False)
            End Using
        Catch ex As OperationCanceledException
        Catch ex As Exception
            Message(ex.Message, True)
        Finally
            SetBusy(False)
        End Try
        ' Runs after Finally has cleared busy, so the busy check in ContinueRestoreAsync passes
        ' and the upload starts at once.
        If loaded AndAlso Not IsDisposed Then Await ContinueRestoreAsync()
    End Sub

    Private Async Function FollowAsync() As Threading.Tasks.Task
        Do
            DisplayState()
            ' Polling stops on states that need the user or this form to act; Uploading is
            ' included because the upload is done from ContinueRestoreAsync, not by waiting.
            If {"AwaitingConfirmation", "Completed", "RolledBack", "Failed", "Cancelled", "Uploading"}.Contains(info.State) Then Exit Do
            ' Waits 2 seconds between polls, e.g. Staging is shown, then refreshed after 2 s until
            ' a stop state arrives; closing the form aborts the wait.
            Await Threading.Tasks.Task.Delay(2000, cancellation.Token)
            info = Await client.StatusAsync(draft.RequestId, cancellation.Token)
        Loop Until IsDisposed
    End Function

    Private Async Sub RunClick(sender As Object, e As EventArgs) Handles run.Click
        Await ContinueRestoreAsync()
    End Sub

    Private Async Function ContinueRestoreAsync() As Threading.Tasks.Task
        If busy Then Return
        SetBusy(True)
        Try
            client.RequireAdministration()
            If draft Is Nothing Then Throw New InvalidOperationException("اختر النسخة من الجهاز أولًا.")

            info = Await client.StartAsync(draft, cancellation.Token)
            ' A failed request is retried once with the same RequestId before the flow goes on.
            If info.State = "Failed" Then info = Await client.RetryAsync(draft.RequestId, cancellation.Token)
            If info.State = "Uploading" Then
                DisplayState()
                ' Progress values update the progress bar on the UI thread, unless the form is
                ' gone.
                info = Await client.UploadAsync(draft, New Progress(Of Integer)(Sub(value)
                                                                                   If Not IsDisposed Then progress.Position = value
                                                                               End Sub), cancellation.Token)
            End If

            Await FollowAsync()
            If Not IsDisposed AndAlso info IsNot Nothing AndAlso info.State = "AwaitingConfirmation" Then
                ' ConfirmSelectedAsync returns at once while busy, so the flag is cleared first;
                ' Finally clears it again.
                SetBusy(False)
                Await ConfirmSelectedAsync()
            End If
        Catch ex As OperationCanceledException
        Catch ex As Exception
            Message(ex.Message, True)
        Finally
            SetBusy(False)
        End Try
    End Function

    Private Async Sub ConfirmClick(sender As Object, e As EventArgs) Handles confirm.Click
        Await ConfirmSelectedAsync()
    End Sub

    Private Async Function ConfirmSelectedAsync() As Threading.Tasks.Task
        ' Thanks to OrElse short-circuiting, the warning dialog appears only when all earlier
        ' checks pass; No is the default button.
        If busy OrElse info Is Nothing OrElse info.State <> "AwaitingConfirmation" OrElse
           XtraMessageBox.Show(Me,
            "استعادة بيانات «" & info.SourceTitle & "» إلى «" & info.TargetTitle & "»؟" & Environment.NewLine &
            "ستُستبدل بيانات الشركة الحالية بمحتويات النسخة بتاريخ " & info.SourceBackupDate & ". ستُؤخذ نسخة أمان قبل الاستبدال.",
            "تأكيد استعادة النسخة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
        SetBusy(True)
        Try
            ' The server's reply replaces info, then polling continues until a stop state such as
            ' Completed or RolledBack.
            info = Await client.ConfirmAsync(info, cancellation.Token)
            Await FollowAsync()
        Catch ex As OperationCanceledException
        Catch ex As Exception
            Message(ex.Message, True)
        Finally
            SetBusy(False)
        End Try
    End Function

End Class
