Imports System.IO
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json
Imports ZaldaTor.Core

Partial Public Class FrmSilaSyncCenter
    Inherits XtraForm

    'Importing a transfer file is a write, so it is only offered to a user
    'who can manage the desk.
    Private Async Sub ImportFileButton_Click(sender As Object, e As EventArgs) Handles ImportFileButton.Click
        If _importing OrElse Not _canManage Then Return
        Dim path = PickSyncFile()
        If String.IsNullOrWhiteSpace(path) Then Return

        _importing = True
        ImportFileButton.Enabled = False
        StatusLabel.Text = "جارٍ استيراد الملف..."

        Dim line As String
        Try
            'The connection and the user number are read here and handed to
            'the import.
            ' When the connection or the user cannot be read, the import does not run and the
            ' import_failed line is shown.
            Dim connectionString As String = OBJ.SQLconn.ConnectionString
            Dim userNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            Dim outcome = Await SilaOfflineDeskSync.ImportAsync(connectionString, path, userNumber)
            line = outcome.Line
        Catch
            ' Any failure, including one raised by the import itself, ends with the same
            ' import_failed line.
            line = SilaOfflineDeskSync.ImportReason("import_failed")
        End Try

        ' Cleared before the disposed check, so a closed form never leaves the flag set.
        _importing = False
        If Me.IsDisposed Then Return
        Await RefreshAllAsync()
        If Me.IsDisposed Then Return
        StatusLabel.Text = line
        UpdateCommands()
    End Sub

    'Device maintenance. A stopped device sends no new documents until it is
    'resumed; the documents saved on it stay there.
    Private Async Sub StopDeviceButton_Click(sender As Object, e As EventArgs) Handles StopDeviceButton.Click
        Await ChangeDeviceAsync(True)
    End Sub

    Private Async Sub ResumeDeviceButton_Click(sender As Object, e As EventArgs) Handles ResumeDeviceButton.Click
        Await ChangeDeviceAsync(False)
    End Sub

    'Stops or resumes the focused device after the user confirms.
    Private Async Function ChangeDeviceAsync(stopIt As Boolean) As Task
        Dim row = FocusedDevice()
        ' A row without a device key has nothing to stop or resume.
        If row Is Nothing OrElse IsDBNull(row("DeviceKey")) Then Return
        Dim code As Integer = Convert.ToInt32(row("DeviceCode"))
        ' Two digits, so device 5 shows as "05".
        Dim codeText As String = code.ToString("00")

        Dim question As String = If(stopIt,
            "إيقاف الجهاز " & codeText & " يمنعه من إرسال مستندات جديدة حتى تستأنفه. تبقى مستنداته المحفوظة عليه. هل تريد المتابعة؟",
            "استئناف الجهاز " & codeText & " يعيد إرسال مستنداته. هل تريد المتابعة؟")
        ' The test hook answers in place of the dialog.
        If TestAskDevice IsNot Nothing Then
            If Not TestAskDevice(question) Then Return
        ElseIf Not VelratoOfflineDialogs.AskOne(Me, If(stopIt, "إيقاف الجهاز", "استئناف الجهاز"), question, "متابعة", "رجوع", False, VelratoOfflineDialogs.DialogIcon.Warning) Then
            Return
        End If

        Dim deviceKey = CType(row("DeviceKey"), Guid)
        Await RunAction(Sub() If stopIt Then _service.StopDevice(deviceKey) Else _service.ResumeDevice(deviceKey),
                        If(stopIt, "أُوقف الجهاز " & codeText & ".", "استؤنف الجهاز " & codeText & "."))
    End Function

    'Approves the given documents one at a time. Each approval is its own
    'call, so one refusal does not hold back the others; the reason for each
    'refusal is kept by document.
    Private Async Sub RunBatch(targets As List(Of DataRow))
        If _batchRunning OrElse Me.IsDisposed Then Return
        If targets Is Nothing OrElse targets.Count = 0 Then
            StatusLabel.Text = "لا يوجد ما يمكنك اعتماده في القائمة."
            Return
        End If
        If Not AskBatch(BatchQuestion(targets)) Then Return

        Dim connectionString As String = String.Empty
        Dim userNumber As Long = 0
        ' The test hook approves without a connection or a user number.
        If TestApproveRequest Is Nothing Then
            Try
                connectionString = OBJ.SQLconn.ConnectionString
                userNumber = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            Catch ex As Exception
                StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(
                    "تعذر بدء الاعتماد: " & ex.Message,
                    "تعذر بدء الاعتماد. أعد المحاولة.")
                Return
            End Try
        End If

        ' Set only after every early exit above, so none of them leaves the batch marked as
        ' running.
        _batchRunning = True
        UpdateApproveRail(True)
        'The documents are approved in the order of their date; when that
        'order cannot be read, the awaiting order stands.
        Dim ordered = SilaWebSyncCenterService.OrderAwaitingRows(
            targets.Where(Function(r) RowId(r) <> Guid.Empty))
        ' Date ordering needs the live service, a connection and at least two documents. Otherwise
        ' the awaiting order is used as it stands.
        If TestApproveRequest Is Nothing AndAlso _service IsNot Nothing AndAlso connectionString <> "" AndAlso ordered.Count > 1 Then
            StatusLabel.Text = "ترتيب المستندات بتاريخ عملها..."
            Try
                Dim service = _service
                Dim ids = ordered.Select(Function(r) RowId(r)).ToList()
                'Runs off the screen thread.
                Dim order = Await Task.Run(Function()
                                               Return SilaWebSyncCenterService.OrderForApproval(service, ids)
                                           End Function)

                Dim positions As New Dictionary(Of Guid, DataRow)
                For Each row In ordered
                    ' If two rows share an id, the first one is kept.
                    If Not positions.ContainsKey(RowId(row)) Then positions.Add(RowId(row), row)
                Next
                ' Rebuilds the batch in the order the service returned. A row whose id the service
                ' does not return is left out, so the batch can shrink here.
                ordered = order.Where(Function(id) positions.ContainsKey(id)) _
                               .Select(Function(id) positions(id)).ToList()
            Catch
            End Try
            ' The Finally below is not reached yet, so the running flag must be cleared here when
            ' the form closed during the ordering call.
            If Me.IsDisposed Then
                _batchRunning = False
                Return
            End If
        End If

        Dim approved As Integer = 0
        Try
            For position As Integer = 0 To ordered.Count - 1
                Dim documentId = RowId(ordered(position))
                ' Counts from one, so the third of ten documents shows "3 من 10".
                StatusLabel.Text = "اعتماد " & (position + 1).ToString() & " من " & ordered.Count.ToString() & "..."

                'Each approval runs off the screen thread.
                Dim outcome As SilaWebRequests.SilaWebBatchApproveResult = Await Task.Run(Function() ApproveOne(connectionString, userNumber, documentId))
                ' Returning here still runs the Finally, so the batch flag is cleared even when
                ' the form closed mid-batch.
                If Me.IsDisposed Then Return

                If outcome IsNot Nothing AndAlso outcome.Approved Then
                    approved += 1
                    ' A document approved on a later run drops the refusal reason kept from an
                    ' earlier one.
                    _batchReasons.Remove(documentId)
                Else
                    ' A missing result counts as a refusal. The service note is preferred, and the
                    ' code text is used only when the note is empty.
                    Dim reason As String = If(outcome Is Nothing, "", outcome.Note)
                    If reason = "" Then
                        reason = SilaWebSyncCenterService.BatchRefusalText(If(outcome Is Nothing, "", outcome.Code))
                    End If
                    _batchReasons(documentId) = reason
                End If
            Next
        Finally
            _batchRunning = False
        End Try
        If Me.IsDisposed Then Return

        Await RefreshAllAsync()
        If Me.IsDisposed Then Return
        ' The total is the ordered count, which leaves out rows with an empty id and rows dropped
        ' by the date ordering.
        StatusLabel.Text = BatchResultLine(approved, ordered.Count)
        UpdateCommands()
    End Sub

End Class
