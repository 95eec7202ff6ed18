' Runs support-client work on background tasks and marshals results back to the form, with form
' disposal and shutdown checked after each await. ExecuteDetailActionAsync wraps a ticket action
' in the operation gate opened by BeginOperationAsync and closed by EndOperation, then refreshes
' the ticket list. ShowOutboxStatusAsync reads the local outbox, updates the pending-ticket flag
' and the connection label, and then clears acknowledgments it has already shown.
' ProblemExportClick builds a problem bundle off the UI thread, then uploads it, reports its path
' or stages it as the only new-request attachment.
Imports System.IO
Imports System.Net.Sockets
Imports DevExpress.XtraEditors
Imports ZaldaTor.Core

Partial Public Class FrmZaldaTorClient
    Inherits XtraForm


    ''' <summary>
    ''' Returns True only when the action ran and the refresh finished; False covers a closed gate,
    ''' cancellation, shutdown and errors.
    ''' </summary>
    Private Async Function ExecuteDetailActionAsync(action As Action, ticketId As Long) As Task(Of Boolean)
        ' This returns before the Try, so EndOperation runs only after the gate was really
        ' entered.
        If Not Await BeginOperationAsync() Then Return False
        Try
            Await Task.Run(action, _lifetimeCancellation.Token)
            ' The form may have closed while the action ran, so UI controls are not touched after
            ' that.
            If Not CanContinue() Then Return False
            txtCustomerResponse.Text = String.Empty
            Await RefreshTicketsCoreAsync(True, True)
            Return True
        Catch ex As OperationCanceledException
            Return False
        Catch ex As Exception
            If CanContinue() Then PresentSupportException(ex, "تسجيل الرد", True)
            Return False
        Finally
            EndOperation(ZaldaTorOperationKind.UserAction)
        End Try
    End Function

    Private Async Function ShowOutboxStatusAsync() As Task
        Dim outbox As ZaldaTorOutboxStatus
        outbox = Await Task.Run(Function() ZaldaTorOutboxStore.GetStatus(), _lifetimeCancellation.Token)
        If CanContinue() Then
            ' The pending flag is set before ApplyActiveTicketPolicy so the policy sees the
            ' current outbox.
            _hasPendingLocalTicket = outbox.PendingCount > 0
            ApplyActiveTicketPolicy()
            ' The label's Tag keeps the unsuffixed state text, so repeated calls replace the
            ' suffix rather than stacking it.
            Dim baseText As String = Convert.ToString(lblConnectionState.Tag)
            ' Pending items take precedence: with both pending items and acknowledgments, only the
            ' unsent suffix appears.
            If outbox.PendingCount > 0 Then
                lblConnectionState.Text = baseText & " — لم يُرسل بعد"
            ElseIf outbox.Acknowledgments.Count > 0 Then
                lblConnectionState.Text = baseText & " — تم الإرسال"
            Else
                lblConnectionState.Text = baseText
            End If

            ' Acknowledgments are cleared only after being displayed, so the sent suffix shows
            ' once per batch; if the form closed first, they stay for a later call.
            If outbox.Acknowledgments.Count > 0 Then
                Await Task.Run(Sub() ZaldaTorOutboxStore.Clear(outbox.Acknowledgments), _lifetimeCancellation.Token)
            End If
        End If
    End Function


    Private Async Function BeginOperationAsync() As Task(Of Boolean)
        ' State is checked both before and after waiting, because the form can start closing while
        ' queued on the gate.
        If _isClosing OrElse IsDisposed Then Return False
        Try
            Await _operationGate.EnterAsync(_lifetimeCancellation.Token)
        Catch ex As OperationCanceledException
            Return False
        End Try

        If _isClosing OrElse IsDisposed Then
            ' The gate was entered, so it must be released here or later operations would wait
            ' forever.
            _operationGate.ExitGate()
            Return False
        End If

        SetBusyState(True)
        Return True
    End Function


    Private Async Sub ProblemExportClick(sender As Object, e As EventArgs) Handles BtnProblemExport.Click
        ' Disabling the button blocks a second export while this one is awaiting.
        BtnProblemExport.Enabled = False
        Try
            Dim issueId = _problemBundleID
            ' Client name falls back from company name to activation key owner, then requester
            ' name, then a fixed placeholder.
            Dim buildClientName As String = If(String.IsNullOrWhiteSpace(_companyName), Convert.ToString(GlobalVariables.ActivationKeyOwner), _companyName)
            If String.IsNullOrWhiteSpace(buildClientName) Then buildClientName = txtRequesterName.Text
            If String.IsNullOrWhiteSpace(buildClientName) Then buildClientName = "عميل غير محدد"
            Dim request As New ProblemBundleRequest() With {
                .Info = New ZaldaTorProblemInfo() With {
                    .IssueID = issueId,
                    .ClientName = buildClientName,
                    .ClientContact = txtRequesterContact.Text,
                    .RequestedBy = txtRequesterName.Text,
                    .Product = Convert.ToString(VelratoName),
                    .Version = Application.ProductVersion,
                    .Subject = If(String.IsNullOrWhiteSpace(txtSubject.Text), "مشكلة مسجلة في النظام", txtSubject.Text),
                    .Description = If(String.IsNullOrWhiteSpace(memoDescription.Text), "أرفقت حزمة المشكلة التي تضم السجل والمرفقات. أرجو مراجعة التفاصيل.", memoDescription.Text),
                    .DiagnosticReference = If(_lastSupportFailure Is Nothing, "", _lastSupportFailure.Reference)
                },
                .StagedFiles = (From item In _stagedAttachments
                                Where Not IsProblemBundleMachineryName(item.FileName)
                                Select New KeyValuePair(Of String, Byte())(item.FileName, DirectCast(item.Content.Clone(), Byte()))).ToList(),
                .LastFailure = _lastSupportFailure,
                .IncludeLastFailure = _supportConnectionFailed,
                .OutputRoot = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "Support", "Problems"),
                .EnvironmentSnapshot = ZaldaTorEnvironmentSnapshot.CaptureRequest()
            }
            SetProblemStatusNote("جاري تجهيز ملف المشكلة...")

            Dim result = Await Task.Run(Function() BuildProblemBundle(request))
            If Not CanContinue() Then Return
            _lastProblemBundleName = result.BundleName
            _environmentSnapshotAttached = True
            If HasActiveTicket() Then
                SetProblemStatusNote("جاري رفع ملف المشكلة إلى الطلب النشط...")
                Dim uploaded As Boolean = Await UploadBundleToActiveTicketAsync(result)
                If Not CanContinue() Then Return
                SetProblemStatusNote(If(uploaded, "رُفعت ملفات المشكلة إلى الطلب النشط.", "تعذّر رفع ملف المشكلة إلى الطلب النشط؛ الملف جاهز في: " & result.BundlePath))
            ElseIf Not result.ReadyToAttach Then
                SetProblemStatusNote("ملف المشكلة جاهز: " & result.BundlePath)
            Else
                ' The bundle replaces the staged list; the old list is kept so it can be restored
                ' if staging fails.
                Dim previousStaged = _stagedAttachments.ToArray()
                _stagedAttachments.Clear()
                If Not StageAttachmentContent(result.BundleName, result.Content) Then
                    _stagedAttachments.AddRange(previousStaged)
                    RefreshStagedAttachments()
                    SetProblemStatusNote("ملف المشكلة جاهز ولم يُرفق: " & result.BundlePath)
                Else
                    If String.IsNullOrWhiteSpace(txtSubject.Text) Then txtSubject.Text = "مشكلة مسجلة في النظام"
                    If String.IsNullOrWhiteSpace(memoDescription.Text) Then memoDescription.Text = "أرفقت حزمة المشكلة التي تضم السجل والمرفقات. أرجو مراجعة التفاصيل."
                    tabsSupport.SelectedTabPage = tabNewRequest
                    SetProblemStatusNote("أُرفق ملف المشكلة بالطلب. راجع المرفقات ثم اضغط «إرسال الطلب»")
                End If
            End If

        Catch ex As Exception
            If CanContinue() Then PresentSupportException(ex, "تجهيز سجل المشكلة", False)
        Finally
            ' The button is re-enabled on every path, unless the form is already disposed.
            If Not IsDisposed Then BtnProblemExport.Enabled = True
        End Try

    End Sub

End Class
