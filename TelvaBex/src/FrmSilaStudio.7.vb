' Three async handlers on the studio form: sharing a saved report, toggling the favourite flag of
' the selected library report, and choosing an account to send the current rendered result to.
' Each copies form fields into locals before handing repository calls to Task.Run. After an await
' that leaves the UI thread, the handler checks IsDisposed before touching the form again. A
' failed favourite request keeps its request id, so a retry with the same payload reuses it.
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public Class FrmSilaStudio
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function ShareReportAsync() As Task
        ' Zero or a negative id means no saved report is loaded, so sharing stops with the Arabic
        ' message.
        If Me.reportId <= 0L Then
            Throw New ArgumentException("احفظ التقرير أو افتحه من «تقاريري» أولًا.")
        End If
        ' The background lambdas read only these locals, never the form's fields.
        Dim studioContext As VelratoReportStudioContext = Me.context
        Dim sharedReportId As Long = Me.reportId
        Dim definition As JObject = Await Task.Run(Function() SilaReportStudioRepository.Execute(studioContext, "read", JObject.Parse("{""report_id"":" & sharedReportId.ToString(CultureInfo.InvariantCulture) & "}"), Guid.Empty))

        Dim sharing As JObject = Await Task.Run(Function()
                                                    Dim report As JObject
                                                    report = SilaSchemaCatalog.ExecuteJson(studioContext, "WhatsIDServices", JObject.Parse("{""command_name"": ""get_report_sharing"", ""parameters"": {""report_id"": " & sharedReportId.ToString(CultureInfo.InvariantCulture) & "}}"), Guid.Empty)
                                                    Return report
                                                End Function)

        ' The form may have closed during the two background reads.
        If Me.IsDisposed Then Return
        Using sheet As New FrmReportStudioChoice()
            sheet.ConfigureSharing(definition, sharing)
            If sheet.ShowDialog(Me) <> DialogResult.OK Then Return
            ' The request carries the form's revision together with whatever users and groups the
            ' dialog returned.
            Dim request As New JObject(New JProperty("report_id", Me.reportId), New JProperty("revision", Me.revision), New JProperty("users", sheet.SelectedUsers), New JProperty("groups", sheet.SelectedGroups))
            Dim saved As JObject = Await Task.Run(Function() SilaReportStudioRepository.Execute(studioContext, "share", request, Guid.Empty))
            If Me.IsDisposed Then Return
            ReadIdentity(saved)
            Status("حُفظت مشاركة التقرير.")
        End Using
    End Function

    Private Async Function ToggleFavouriteAsync() As Task
        Dim report As JObject = SelectedLibraryReport()
        If report Is Nothing Then Return
        Dim request As New JObject From {{"report_id", report.Value(Of Long)("report_id")}}
        ' A missing or null flag counts as false, so the request sets it to true.
        request.Add("is_favourite", Not report.Value(Of Boolean?)("is_favourite").GetValueOrDefault())
        ' A missing revision is sent as 0.
        request.Add("expected_revision", report.Value(Of Integer?)("favourite_revision").GetValueOrDefault())
        Dim payload As String = SilaReportStudioDialogue.Canonical(request)
        ' A new id is made only when none is pending or the canonical payload differs. Example: a
        ' failed attempt leaves the id set, and the same toggle on the same revision reuses it.
        If Me.favoriteRequest = Guid.Empty OrElse payload <> Me.favoritePayload Then
            Me.favoriteRequest = Guid.NewGuid()
            Me.favoritePayload = payload
        End If
        Dim studioContext As VelratoReportStudioContext = Me.context
        Dim requestId As Guid = Me.favoriteRequest
        Dim failure As Exception = Nothing
        Try
            Await Task.Run(Function() SilaReportStudioRepository.Execute(studioContext, "favorite", request, requestId), Me.lifetime.Token)
            ' The pending id is cleared only after success.
            Me.favoriteRequest = Guid.Empty
            Me.favoritePayload = ""
        Catch ex As Exception
            failure = ex
        End Try
        ' The library is refreshed on both success and failure, and only then is the failure
        ' rethrown.
        Await RefreshLibraryAsync()
        If failure IsNot Nothing Then Throw failure
        Status("حُفظ اختيار المفضلة.")
    End Function

    Private Async Function ChooseSendAccountAsync() As Task
        Await EnsureRenderedAsync()
        ' Nothing happens when no render is available.
        If Me.IsDisposed OrElse Me.rendered Is Nothing Then Return
        Using chooser As New FrmReportStudioChoice()
            chooser.ConfigureLookup(Me.context, "account_id", "حساب المستلم", Nothing)
            If chooser.ShowDialog(Me) <> DialogResult.OK Then
                Status("لم يُختر حساب.")
                Return
            End If
            ' The run id and definition hash of this render are stored with the chosen account.
            Dim current As VelratoReportStudioRendered = Me.rendered
            InvalidateDelivery()
            Me.sendAccountId = chooser.SelectedId
            Me.sendRun = current.RunID
            Me.sendHash = current.DefinitionHash
            AccountValueLabel.Text = chooser.SelectedLabel
            DeliveryGroup.Visible = True
            Tabs.SelectedTabPage = ResultPage
            Status("راجع نص الرسالة ثم اضغط «إرسال».")
        End Using
    End Function

End Class
