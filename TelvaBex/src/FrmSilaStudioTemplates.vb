' Lists the report-book templates available to the current studio context and lets the user
' preview a template, restore an older revision or open it in the full designer. Loaded captures
' the context once and reads the catalog off the UI thread. Every button then runs through Work,
' which skips the action while busy or before a context exists, re-checks access with Demand and
' turns failures into status text. templateItems stays index-aligned with TemplateBox, so the
' selected index reads JSON fields of the chosen template. After a restore or a design session the
' catalog is reloaded and the previous selection is kept.
Imports System.IO
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json.Linq

Public Class FrmSilaStudioTemplates

    ''' <summary>
    ''' Set in Loaded and Nothing until then, so Work does nothing before the form has loaded.
    ''' </summary>
    Private context As VelratoReportStudioContext
    ''' <summary>
    ''' Catalog entries in the same order as TemplateBox items; FillTemplates always rebuilds both
    ''' together.
    ''' </summary>
    Private ReadOnly templateItems As New List(Of JObject)
    ''' <summary>
    ''' Prevents overlapping actions in Work and stops TemplateChanged from re-enabling buttons
    ''' while an action is still running.
    ''' </summary>
    Private busy As Boolean

    ''' <summary>
    ''' Actions are enabled only when idle and at least one template exists. Restore also needs at
    ''' least two revisions, so a template with a single revision leaves it disabled.
    ''' </summary>
    Private Sub SetBusy(value As Boolean)
        busy = value
        Dim hasTemplate = Not value AndAlso templateItems.Count > 0
        DesignButton.Enabled = hasTemplate
        PreviewButton.Enabled = hasTemplate
        RefreshButton.Enabled = Not value
        RestoreButton.Enabled = hasTemplate AndAlso RevisionBox.Properties.Items.Count > 1
        TemplateBox.Enabled = Not value
        RevisionBox.Enabled = Not value
        UseWaitCursor = value
    End Sub

    ''' <summary>
    ''' Checks for disposal because async handlers can finish after the form has closed; a null text
    ''' shows as empty.
    ''' </summary>
    Private Sub Status(text As String)
        If Not IsDisposed Then StatusLabel.Text = If(text, "")
    End Sub

    ''' <summary>
    ''' The selection key joins report_name and sheet_id with a pipe, so a template found again
    ''' after a reload stays selected even if its position changed.
    ''' </summary>
    Private Sub FillTemplates(items As JArray)
        ' الحفاظ على الاختيار عبر إعادة التعبئة (بعد تحديث أو استعادة)
        Dim previous = If(TemplateBox.SelectedIndex >= 0 AndAlso TemplateBox.SelectedIndex < templateItems.Count,
                          CStr(templateItems(TemplateBox.SelectedIndex)("report_name")) & "|" & CStr(templateItems(TemplateBox.SelectedIndex)("sheet_id")), Nothing)

        templateItems.Clear()
        TemplateBox.Properties.Items.Clear()
        ' A null array is treated as empty and non-object elements are skipped, which keeps
        ' templateItems and the box items the same length.
        For Each item As JObject In If(items, New JArray()).OfType(Of JObject)
            templateItems.Add(item)
            TemplateBox.Properties.Items.Add(CStr(item("title")))
        Next

        ' With no templates, revisions left over from the previous selection are cleared here.
        If templateItems.Count = 0 Then
            RevisionBox.Properties.Items.Clear()
            Return
        End If

        ' With no previous selection, or a key that is no longer in the catalog, restore is -1 and
        ' Math.Max falls back to the first template.
        Dim restore = If(previous Is Nothing, -1,
                         templateItems.FindIndex(Function(item) CStr(item("report_name")) & "|" & CStr(item("sheet_id")) = previous))
        TemplateBox.SelectedIndex = Math.Max(0, restore)
        ' Called directly so revisions are rebuilt even when the restored index equals the current
        ' one.
        FillRevisions()
    End Sub

    ''' <summary>
    ''' Button states are refreshed only when idle, so a running action keeps its buttons locked.
    ''' </summary>
    Private Sub TemplateChanged(sender As Object, e As EventArgs) Handles TemplateBox.SelectedIndexChanged
        FillRevisions()
        If Not busy Then SetBusy(False)
    End Sub

    ''' <summary>
    ''' A missing or non-array revisions value is treated as empty; otherwise the first revision is
    ''' preselected.
    ''' </summary>
    Private Sub FillRevisions()
        RevisionBox.Properties.Items.Clear()
        If TemplateBox.SelectedIndex < 0 OrElse TemplateBox.SelectedIndex >= templateItems.Count Then Return

        For Each revision As JObject In If(TryCast(templateItems(TemplateBox.SelectedIndex)("revisions"), JArray), New JArray()).OfType(Of JObject)
            RevisionBox.Properties.Items.Add(CStr(revision("revision")))
        Next
        If RevisionBox.Properties.Items.Count > 0 Then RevisionBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Throws ArgumentException when nothing valid is selected, and Work shows that message in the
    ''' status label.
    ''' </summary>
    Private Function SelectedTemplate() As VelratoReportStudioTemplates.Target
        If TemplateBox.SelectedIndex < 0 OrElse TemplateBox.SelectedIndex >= templateItems.Count Then
            Throw New ArgumentException("اختر قالب دفتر متاحًا.")
        End If

        Dim item = templateItems(TemplateBox.SelectedIndex)
        Return VelratoReportStudioTemplates.Resolve(context, CStr(item("report_name")), item.Value(Of Long)("sheet_id"))
    End Function

    ''' <summary>
    ''' The context is copied into a local before Task.Run, and the catalog is applied on the UI
    ''' thread after the Await.
    ''' </summary>
    Private Async Function ReloadAsync() As Task
        Dim studioContext = context
        Dim templates = Await Task.Run(Function() VelratoReportStudioTemplates.Catalog(studioContext))
        FillTemplates(templates)
    End Function

    Private Async Sub RefreshClicked(sender As Object, e As EventArgs) Handles RefreshButton.Click
        Await Work(Async Function()
                       Await ReloadAsync()
                       Status("حُدّثت القوالب.")
                   End Function)
    End Sub

    Private Async Sub PreviewClicked(sender As Object, e As EventArgs) Handles PreviewButton.Click
        Await Work(Async Function()
                       Dim target = SelectedTemplate()
                       Dim studioContext = context
                       Status("يجهّز المعاينة…")
                       ' Reading the stored template and rendering the PDF run on a worker thread;
                       ' layout_xml is stored as base64 and decoded before rendering.
                       Dim pdf = Await Task.Run(Function()
                                                    Dim stored = VelratoReportStudioTemplates.Read(studioContext, target, Nothing)
                                                    Return SilaReportStudioTemplatePreview.Render(studioContext, target, Convert.FromBase64String(CStr(stored("template")("layout_xml"))), Nothing)
                                                End Function)
                       ' Access is checked again after rendering, before anything is written to
                       ' disk or opened.
                       SilaReportStudioService.Demand(studioContext)

                       ' A GUID file name in the temp folder keeps each preview from clashing with
                       ' earlier ones that may still be open.
                       Dim pdfPath = IO.Path.Combine(IO.Path.GetTempPath(), "SilaTemplate-" & Guid.NewGuid().ToString("N") & ".pdf")
                       File.WriteAllBytes(pdfPath, pdf)
                       ' UseShellExecute opens the PDF with the system's default viewer.
                       Process.Start(New ProcessStartInfo(pdfPath) With {.UseShellExecute = True})
                       Status("فُتحت معاينة القالب.")
                   End Function)
    End Sub

    Private Async Sub RestoreClicked(sender As Object, e As EventArgs) Handles RestoreButton.Click
        Await Work(Async Function()
                       Dim target = SelectedTemplate()
                       ' The text of the revision chosen in RevisionBox is parsed with CLng as the
                       ' revision to restore, so a non-numeric item raises an error that Work
                       ' reports.
                       If RevisionBox.SelectedIndex < 0 Then Throw New ArgumentException("اختر إصدارًا محفوظًا.")
                       Dim revision = templateItems(TemplateBox.SelectedIndex)
                       ' expected_revision is the selected catalog entry's own revision field, and
                       ' a fresh GUID accompanies each restore request.
                       Dim request As New JObject(
                           New JProperty("report_name", target.ReportName),
                           New JProperty("sheet_id", target.Sheet),
                           New JProperty("revision", CLng(CStr(RevisionBox.SelectedItem))),
                           New JProperty("expected_revision", revision.Value(Of Long)("revision")))
                       Dim studioContext = context
                       Await Task.Run(Function() VelratoReportStudioTemplates.Restore(studioContext, request, Guid.NewGuid()))
                       ' Reloading shows the new revision, and FillTemplates keeps the same
                       ' template selected.
                       Await ReloadAsync()
                       Status("استُعيد التصميم في إصدار جديد، مع الاحتفاظ بالإصدارات السابقة.")
                   End Function)
    End Sub

    Private Async Sub DesignClicked(sender As Object, e As EventArgs) Handles DesignButton.Click
        Await Work(Async Function()
                       Dim target = SelectedTemplate()
                       Dim studioContext = context
                       ' Revision and layout_hash come from this single read and are updated after
                       ' each save, so every save states the version it replaces.
                       Dim loaded = Await Task.Run(Function() VelratoReportStudioTemplates.Read(studioContext, target, Nothing))
                       Dim document = CType(loaded("template"), JObject)
                       Dim currentRevision = document.Value(Of Long)("revision")
                       Dim currentHash = CStr(document("layout_hash"))
                       Dim layoutXml = Convert.FromBase64String(CStr(document("layout_xml")))

                       ' The report is built for the report name, given the stored layout, and
                       ' then reloaded from its own SerializeClean output.
                       Using report = VelratoReportStudioTemplates.Factory(target.ReportName)
                           FrmReportsDesigner.ApplyLayoutFromXmlPreservingDataMember(report, layoutXml)
                           FrmReportsDesigner.ApplyLayoutFromXmlPreservingDataMember(report, VelratoReportStudioTemplates.SerializeClean(report))
                           Dim studioSample As New DataTable("StudioPreview")
                           Dim canReadCosts As Boolean
                           ' Cost permission is checked inside an actor session for the studio
                           ' context, which is disposed right after the check.
                           Using readerSession = SilaReportStudioService.EnterActor(studioContext)
                               canReadCosts = SilaInventoryReportQueryPolicy.CanViewCosts()
                           End Using
                           ' مع صلاحية التكلفة ووجود مستند سابق يُعبّأ المصمم من آخر مستند؛ وإلا أعمدة فارغة من كتالوج الحقول
                           If canReadCosts AndAlso SilaReportStudioTemplatePreview.LatestDocument(studioContext, target) > 0L Then
                               ' Render is used here for its callback: the filled data table is
                               ' copied as designer sample data, the filled layout is applied, and
                               ' parameter values are copied by matching name, leaving parameters
                               ' without a match unchanged.
                               SilaReportStudioTemplatePreview.Render(studioContext, target, layoutXml,
                                   Sub(filled)
                                       Dim ds = TryCast(filled.DataSource, DataTable)
                                       ' Only a DataTable source is accepted; any other type ends
                                       ' the design session with an error.
                                       If ds Is Nothing Then Throw New InvalidOperationException("نوع مصدر المعاينة غير مدعوم.")
                                       studioSample = ds.Copy()
                                       FrmReportsDesigner.ApplyLayoutFromXmlPreservingDataMember(report, VelratoReportStudioTemplates.SerializeClean(filled))
                                       For Each reportParameter As Parameter In report.Parameters
                                           Dim match = filled.Parameters.Cast(Of Parameter)().FirstOrDefault(Function(p) p.Name = reportParameter.Name)
                                           If match IsNot Nothing Then reportParameter.Value = match.Value
                                       Next
                                   End Sub)
                           Else
                               ' Without sample data, one Object-typed column is added per Value
                               ' field, with duplicate names skipped, so field bindings still
                               ' resolve against an empty table.
                               For Each field In SilaReportFieldCatalog.EntriesFor(target.ReportName)
                                   If field.Kind = SilaReportFieldKind.Value AndAlso Not studioSample.Columns.Contains(field.Name) Then studioSample.Columns.Add(field.Name, GetType(Object))
                               Next
                           End If
                           report.DataSource = studioSample
                           ' Every print or preview started from the designer re-checks access
                           ' first.
                           AddHandler report.BeforePrint, Sub(printSender As Object, printEvent As System.ComponentModel.CancelEventArgs)
                                                              SilaReportStudioService.Demand(studioContext)
                                                          End Sub

                           ' The sheet id becomes the designer's DocumentType through CInt, which
                           ' throws if it exceeds the Integer range.
                           Using designer As New FrmReportsDesigner With {
                               .Rpt = report,
                               .RptName = target.ReportName,
                               .DocumentType = CInt(target.Sheet),
                               .StudioPreviewSource = studioSample
                           }
                               designer.StudioValidateHandler = Sub() SilaReportStudioService.Demand(studioContext)
                               ' Each save sends the revision and hash from the last read, then
                               ' reads the template again so the next save in the same session
                               ' compares against the version just written.
                               designer.StudioSaveHandler = Sub(edited As XtraReport)
                                                                VelratoReportStudioTemplates.SaveBytes(studioContext, target, VelratoReportStudioTemplates.SerializeClean(edited), currentRevision, currentHash, Guid.NewGuid())
                                                                Dim saved = CType(VelratoReportStudioTemplates.Read(studioContext, target, Nothing)("template"), JObject)
                                                                currentRevision = saved.Value(Of Long)("revision")
                                                                currentHash = CStr(saved("layout_hash"))
                                                            End Sub
                               designer.ShowDialog(Me)
                           End Using
                       End Using

                       ' Runs after the designer closes, whether or not anything was saved.
                       Await ReloadAsync()
                       Status("أُغلق المصمم. القالب المحفوظ يُستعمل في الطباعة من الآن.")
                   End Function)
    End Sub

    ''' <summary>
    ''' Locks the buttons, captures the context, and checks access and reads the catalog on a worker
    ''' thread. The IsDisposed checks cover the form closing during the wait, and errors are logged
    ''' under a fixed tag before being shown through FriendlyError.
    ''' </summary>
    Private Async Sub Loaded(sender As Object, e As EventArgs) Handles MyBase.Load
        SetBusy(True)
        Status("يقرأ قوالب الدفاتر…")
        Try
            context = VelratoReportStudioContext.CaptureNative()
            Dim studioContext = context
            Dim templates = Await Task.Run(Function()
                                               SilaReportStudioService.Demand(studioContext)
                                               Return VelratoReportStudioTemplates.Catalog(studioContext)
                                           End Function)
            If IsDisposed Then Return
            FillTemplates(templates)
            Status(If(templateItems.Count = 0, "لا توجد قوالب دفاتر متاحة لهذا المستخدم. القوالب يديرها من يدير الصلاحيات.", "اختر الدفتر ثم اضغط «المصمم الكامل»."))
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "SilaStudio.Templates.Load", "", Nothing)
            If Not IsDisposed Then Status(FrmSilaStudio.FriendlyError(ex))
        Finally
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs one action at a time and returns at once while busy or before a context exists. Access
    ''' is demanded on a worker thread before each action, and cancellation or any other exception
    ''' becomes status text instead of escaping the Async Sub handlers.
    ''' </summary>
    Private Async Function Work(action As Func(Of Task)) As Task
        If busy OrElse context Is Nothing Then Return
        SetBusy(True)
        Try
            Dim studioContext = context
            Await Task.Run(Sub() SilaReportStudioService.Demand(studioContext))
            Await action()
        Catch ex As OperationCanceledException
            Status("أُوقف الطلب.")
        Catch ex As Exception
            Status(FrmSilaStudio.FriendlyError(ex))
        Finally
            ' Buttons are unlocked on every path unless the form is already disposed.
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Function

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
