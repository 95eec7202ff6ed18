Imports System.Globalization
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json.Linq

Partial Public Class FrmSilaStudio
    Inherits XtraForm

#Region "Namebound parameters"

    ''' <summary>
    ''' Reads the display names of the bound parameters in the background and merges
    ''' them into the parameter grid. When the read fails, each requested parameter is
    ''' marked so that the user chooses it again.
    ''' </summary>
    Private Async Sub RefreshParameterNames()
        ' Newly effective bindings win over labels cached for replaced terms.
        parameterBindingVersion += 1
        ' Snapshot of the binding version. After the await it is compared again, so a newer
        ' refresh makes this one discard its results.
        Dim version = parameterBindingVersion
        Dim filterPeriod = SelectedFilterPeriod()
        ' Context captured before the await, so the lookup uses the context that was current when
        ' it was requested.
        Dim signature = context
        ' Cleared before the early returns, so no labels from earlier bindings survive even when
        ' nothing is requested.
        Me.parameterLabels.Clear()

        If signature Is Nothing OrElse parameterRows.Rows.Count = 0 Then Return
        Dim requests = (
            From row In parameterRows
            Where CStr(row("kind")) = "named" AndAlso CStr(row("value")) <> ""
            Select Tuple.Create(CStr(row("key")), CStr(row("value")))). _
            ToList()
        If requests.Count = 0 Then Return

        Try
            Dim names = Await Task.Run(
                Function() As Dictionary(Of String, String)
                    Return SilaReportDefinitionExecutor.
                        ReadACLNamesForSignature(requests, signature)
                End Function)
            ' A closed form or a newer refresh drops these names instead of overwriting fresher
            ' labels.
            If Me.IsDisposed OrElse version <> parameterBindingVersion Then Return
            For Each kv In names
                parameterLabels(kv.Key) = kv.Value
            Next
            ParamsView.RefreshData()
        Catch ex As Exception
            ' Name lookups are supplementary; never fail the report, mark the
            ' requested parameters instead.
            VelratoFailureDiagnostics.Capture(ex, "SilaStudio.FilterNames", "", Nothing)
            If Me.IsDisposed OrElse version <> parameterBindingVersion Then Return
            For Each request In requests
                ' Failure labels are keyed as "key:value", e.g. "branch:12".
                parameterLabels(request.Item1 & ":" & request.Item2) = "لم يُقرأ الاسم؛ اختر من جديد"
            Next
            ParamsView.RefreshData()
        End Try
    End Sub

#End Region

#Region "Render preview and file generation"

    ''' <summary>
    ''' Renders the report once; an existing render is reused.
    ''' </summary>
    Private Async Function EnsureRenderedAsync() As Task
        If rendered IsNot Nothing Then Return
        If currentRun Is Nothing OrElse currentDefinition Is Nothing OrElse context Is Nothing Then
            Throw New ArgumentException("شغّل التقرير أولًا.")
        End If
        Status("يجهّز ملف التقرير…")
        Dim actual = Await RenderAsync(context, DirectCast(currentDefinition.DeepClone(), JObject), currentRun, lifetime.Token)
        ' The render is kept only while the form is open; later calls then reuse it.
        If Not Me.IsDisposed Then rendered = actual
    End Function

    Private Async Sub ExportClicked(sender As Object, e As EventArgs) Handles PdfButton.Click, ExcelButton.Click
        If busy OrElse context Is Nothing Then Return
        ' Only the PDF button selects PDF; any other sender exports Excel.
        Dim pdf = ReferenceEquals(sender, PdfButton)
        Await Work(Function() ExportAsync(pdf))
    End Sub

#Region "Whatsapp"

    ''' <summary>
    ''' Opens the account picker for sending the report.
    ''' </summary>
    Private Async Sub ChooseSendAccount(sender As Object, e As EventArgs) _
        Handles AccountPickButton.Click, WhatsAppButton.Click
        If busy OrElse context Is Nothing Then Return
        Await Work(Function() ChooseSendAccountAsync())
    End Sub

    ''' <summary>
    ''' Sends the rendered report to the chosen account, provided the report has not
    ''' changed since the account was chosen.
    ''' </summary>
    Private Async Sub SendWhatsAppClicked(sender As Object, e As EventArgs) Handles SendWhatsAppButton.Click
        If busy OrElse context Is Nothing Then Return
        ' The render must still match the run and definition hash recorded when the account was
        ' chosen.
        If rendered Is Nothing OrElse rendered.RunID <> sendRun OrElse rendered.DefinitionHash <> sendHash Then
            DeliveryStatusLabel.Text = "تغيّر التقرير. اختر الحساب من جديد ثم أرسل."
            Return
        End If
        Dim accountKey As Long
        ' NumberStyles.None accepts plain digits only, so "12" parses but " 12", "+12" and "1,200"
        ' fail; zero is rejected as well.
        If String.IsNullOrEmpty(sendAccountId) OrElse
           Not Long.TryParse(sendAccountId, NumberStyles.None, CultureInfo.InvariantCulture, accountKey) OrElse
           accountKey <= 0 Then
            DeliveryStatusLabel.Text = "اختر حساب المستلم أولًا."
            Return
        End If
        ' The run id and the definition hash identify the rendered report.
        Dim runKey = rendered.RunID
        Dim definitionKey = rendered.DefinitionHash
        Dim accountKeyText = sendAccountId
        Dim items = New JObject From {
            {"run_id", runKey.ToString("D")},
            {"definition_hash", definitionKey},
            {"account_id", sendAccountId}
        }
        Dim phone = PhoneBox.Text.Trim()
        ' A phone number is added only when the box is shown and not blank.
        If PhoneBox.Visible AndAlso phone <> "" Then items("phone") = phone
        Dim message = SendMessageBox.Text.Trim()
        If message <> "" Then items("message") = message

        DeliveryStatusLabel.Text = "يجهّز طلب الإرسال…"
        ' Work reports failure with False. A Nothing lastFailure shows as an empty status.
        If Not Await Work(Function() SendWhatsAppAsync(runKey, definitionKey, accountKeyText, items)) Then
            ' Show the last failure in the delivery status.
            If Not Me.IsDisposed Then DeliveryStatusLabel.Text = If(lastFailure, "")
        End If
    End Sub
#End Region

#End Region

#Region "Report versioning"
    ''' <summary>
    ''' Restores the selected saved revision of the report and loads its definition
    ''' into the designer.
    ''' </summary>
    Private Async Function RestoreSelectedRevisionAsync() As Task
        If reportId <= 0 OrElse RevisionsBox.SelectedItem Is Nothing Then Throw New ArgumentException("افتح تقريرًا محفوظًا واختر إصدارًا.")
        Dim identity = New JObject From {
            {"report_id", reportId},
            {"revision", CLng(CStr(RevisionsBox.SelectedItem))},
            {"expected_revision", revision}
        }
        ' Context captured before Task.Run so the background query uses it even if the field
        ' changes.
        Dim conn = context
        Dim restored = Await Task.Run(
            Function() As JObject
                Return SilaReportStudioRepository.Execute(conn, "restore", identity)
            End Function)
        ' A closed form skips loading the restored definition.
        If Me.IsDisposed Then Return
        ReadIdentity(restored)
        libraryLoaded = False
        Dim definitionToken = TryCast(restored("definition"), JObject)
        If definitionToken IsNot Nothing Then Await RunDefinitionAsync(definitionToken, Nothing, lifetime.Token, Nothing)
        Status("رجع التقرير إلى الإصدار المختار في إصدار جديد، والإصدارات السابقة محفوظة.")
    End Function

#End Region

End Class
