' Edits the result of one lab service as a grid of template fields held in an in-memory DataTable,
' either as a standalone form or embedded in a request shell when RequestMode is set.
' EnsureEditorLoaded runs LoadEditor once. LoadEditor reloads the service context and binds a
' saved draft, the current published report, a blank template or a pending device hand-off, then
' works out editability, buttons and guidance from permissions and service state. Edits return
' through BuildDraft, either into LabResultService.Publish via SaveResult or out to the host via
' ExportRequestDraft and ImportRequestDraft. The binding, assayBinding and refreshingExpected
' flags mute change handlers while code writes to the grid and selectors, and dirty tracks unsaved
' user edits for the close prompt and the host.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' A host drives the form through the Request* members and listens to GuidanceChanged,
''' ApprovalChanged and CorrectionStarted; as a plain form it uses its own buttons, menu and status
''' label.
''' </summary>
Public Class FrmLabResultEditor
    Inherits XtraForm

    ''' <summary>
    ''' Only ConnectionString and MedicalServiceID are read from the incoming value; LoadEditor
    ''' replaces it with a freshly loaded context on every load, and a Nothing value makes the load
    ''' fail.
    ''' </summary>
    Public Property Context As MedicalServiceContext
    ''' <summary>
    ''' When set, LoadEditor skips the draft, the grid stays locked, the approve column stays
    ''' hidden, and correction, draft import and direct key corrections are refused.
    ''' </summary>
    Public Property ReadOnlyMode As Boolean
    ''' <summary>
    ''' Set to True only after LabResultService.Publish succeeds in SaveResult and never reset here,
    ''' so a caller can read it after the form closes.
    ''' </summary>
    Public Property WasChanged As Boolean
    ' Surfaced inside FrmLabRequestEditor: header/footer/action bar are hidden
    ' (the request card provides them) while the result grid stays fully behaved.
    Public Property RequestMode As Boolean
    ''' <summary>
    ''' Raised by every SetGuidance call; isError is True only for the "error" state, so warnings
    ''' and successes reach the host as non-errors.
    ''' </summary>
    Public Event GuidanceChanged(message As String, isError As Boolean)
    ''' <summary>
    ''' Read in LoadEditor and again in CorrectClicked; ImportRequestDraft and
    ''' BeginRequestCorrection rebuild rows from it, so they need a load that got past reading the
    ''' template.
    ''' </summary>
    Private template As LabTemplateDefinition
    ''' <summary>
    ''' The grid's data source, replaced by a new table on each bind rather than cleared; Nothing
    ''' before the first bind and from the start of each reload.
    ''' </summary>
    Private table As DataTable
    ''' <summary>
    ''' Zero while no published report exists; a positive id means a published result, which keeps
    ''' the grid locked unless editingCorrection is set.
    ''' </summary>
    Private currentReportId As Long
    ''' <summary>
    ''' True while a published result is being reworked, whether from a stored draft over a
    ''' published report, CorrectClicked, BeginRequestCorrection or a reopening ImportRequestDraft;
    ''' it allows editing of a Completed service.
    ''' </summary>
    Private editingCorrection As Boolean
    ''' <summary>
    ''' Held while LoadAssayForFocusedRow fills the selectors, so ProfileSelectionChanged does not
    ''' reload lots halfway through that fill.
    ''' </summary>
    Private assayBinding As Boolean
    ''' <summary>
    ''' Held during every programmatic rebind; MarkDirty, FocusedFieldChanged,
    ''' ReferenceInputsChanged, UnitChanged and DirectCorrectionKeyPress all return early while it
    ''' is set.
    ''' </summary>
    Private binding As Boolean
    ''' <summary>
    ''' Held while RefreshExpected writes ExpectedText, so UnitChanged and ReferenceInputsChanged
    ''' ignore changes raised by those writes.
    ''' </summary>
    Private refreshingExpected As Boolean
    ''' <summary>
    ''' Unsaved-change marker for the close prompt and RequestDirty; LoadEditor sets it only for
    ''' device-filled grids, and user edits set it through MarkDirty.
    ''' </summary>
    Private dirty As Boolean
    ''' <summary>
    ''' Set after the first EnsureEditorLoaded even when the load failed, so that method never
    ''' retries; StartSpecimenClicked and SaveResult reload directly instead.
    ''' </summary>
    Private editorLoaded As Boolean
    ''' <summary>
    ''' Set when LoadEditor throws; it blocks ImportRequestDraft and direct corrections and makes
    ''' RequestLoaded False.
    ''' </summary>
    Private loadFailed As Boolean
    ''' <summary>
    ''' Correction reason carried in by ImportRequestDraft and out through ExportRequestDraft and
    ''' SaveResult; each load clears it.
    ''' </summary>
    Private requestCorrectionReason As String = String.Empty
    ''' <summary>
    ''' Instrument result ids that filled the current grid; cleared on each load and copied into
    ''' every built draft so the save carries them with the values.
    ''' </summary>
    Private ReadOnly deviceResultIds As New List(Of Long)

    Public ReadOnly Property RequestLoaded As Boolean
        Get
            ' True only after a load bound a table and did not throw.
            Return table IsNot Nothing AndAlso Not loadFailed
        End Get
    End Property

    ' The editor loads only once it is shown or activated by a request shell;
    ' the editorLoaded guard prevents repeat loads.

    Public Sub New()
        InitializeComponent()
    End Sub

    Private ReadOnly Property CurrentUser As Long
        Get
            ' Read on each access rather than cached, so every service call in one method asks for
            ' the user number again.
            Return MedicalClinicalSql.UserNo()
        End Get
    End Property

    Private Sub EditorShown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Standalone path to the one-time load; hosts that never show the form call
        ' EnsureEditorLoaded themselves.
        EnsureEditorLoaded()
    End Sub

    ''' <summary>Host request shells call this when the Result/Task step activates
    ''' the editor; it is equivalent to the first form Shown.</summary>
    Public Sub EnsureEditorLoaded()
        ' A failed load still counts as loaded, so calling again does not retry.
        If editorLoaded Then Return

        ' Permissions are configured before LoadEditor because the load and its button states
        ' query MedicalServicePermissions.IsAllowed.
        MedicalServicePermissions.Configure()
        LoadEditor()
        editorLoaded = True
        ' Runs after the load so the request layout is applied over the visibility choices
        ' LoadEditor makes; it can be called again at any time without harm.
        ApplyRequestPresentation()
    End Sub

    ''' <summary>Presentation for the editor embedded in the request shells, where
    ''' the request card owns the header, footer and the operational action bar.</summary>
    Public Sub ApplyRequestPresentation()
        ' Without RequestMode nothing changes, so the standalone layout keeps its own header,
        ' action bar and assay controls.
        If RequestMode Then
            ' The request card owns the header, footer and the operational action
            ' bar.
            Commands.Visible = False
            BtnStartSpecimen.Visible = False
            PatientLabel.Visible = False
            StatusLabel.Visible = False
            ' Header rows 0 and 3 collapse to zero absolute height, and the header shrinks to a
            ' fixed 94 pixels for the rows that remain.
            Header.RowStyles(0).SizeType = SizeType.Absolute
            Header.RowStyles(0).Height = 0
            Header.RowStyles(3).SizeType = SizeType.Absolute
            Header.RowStyles(3).Height = 0
            Header.Height = 94
            SelectedFieldLabel.Visible = False
            ProfileSelector.Visible = False
            LotSelector.Visible = False
            BtnApplyAssay.Visible = False
        End If
    End Sub

    Private Sub LoadEditor()
        ' Everything is reset to a locked, unbound state first, so a failure partway through never
        ' leaves the previous result editable or enabled.
        loadFailed = False
        ' binding stays set for the whole load so selector and grid writes do not mark the editor
        ' dirty or trigger reference refreshes.
        binding = True
        Grid.DataSource = Nothing
        table = Nothing
        BtnSaveDraft.Enabled = False
        BtnPublish.Enabled = False
        BtnCorrect.Enabled = False
        BtnPreview.Enabled = False
        BtnRevisions.Enabled = False
        BtnStartSpecimen.Visible = False
        ProfileSelector.Properties.DataSource = Nothing
        LotSelector.Properties.DataSource = Nothing
        deviceResultIds.Clear()
        Try
            ' A missing context throws here and is caught below, which marks the load as failed
            ' and shows the message as an error.
            If Context Is Nothing Then Throw New InvalidOperationException("افتح خدمة مختبر محفوظة أولاً.")
            ' The context is reloaded from the database on each load, so status, read-only state
            ' and names reflect the current record.
            Context = MedicalServiceExecutionService.LoadContext(Context.ConnectionString, Context.MedicalServiceID, CurrentUser)
            If Not Context.IsLab Then Throw New InvalidOperationException("الخدمة ليست تابعة للمختبر.")
            PatientLabel.Text = $"{Context.SickName} | ملف: {Context.SickNo} | طلب: {Context.FatoraID} | {Context.EiadaName}"
            template = LabResultService.ReadTemplateForEdit(Context, CurrentUser)
            TemplateLabel.Text = Context.ItemName & " | " & template.TemplateTitle
            Dim specimens = LabResultService.ReadSpecimens(Context, CurrentUser)
            ' Clone copies only the schema, so the selector table starts empty and receives just
            ' the specimens that pass the filter below.
            Dim selectableSpecimens = specimens.Clone()
            For Each row As DataRow In specimens.Rows
                ' Rejected specimens are defects, never valid results: keep them
                ' out of the result flow (the worklist summary explains below).
                If Convert.ToString(row("SpecimenStatus"), Globalization.CultureInfo.InvariantCulture) <> "Rejected" Then
                    selectableSpecimens.ImportRow(row)
                End If
            Next
            SpecimenSelector.Properties.DataSource = selectableSpecimens
            ' LoadPreviousResults handles its own failures, so a broken history query never fails
            ' the whole load.
            LoadPreviousResults()
            TestDate.EditValue = Date.Today
            MethodEditor.Text = System.String.Empty
            NarrativeEditor.Text = System.String.Empty
            ' A positive id here decides below between a correction draft, the published view or a
            ' locked state.
            currentReportId = LabResultService.ReadCurrentReportId(Context, CurrentUser)
            editingCorrection = False
            requestCorrectionReason = String.Empty
            Dim draft As LabResultDraft = Nothing
            Dim publishedReport As LabResultRecord = Nothing
            ' Drafts are not read in read-only mode; lacking access to drafts counts as having
            ' none, while any other read error fails the load.
            If Not ReadOnlyMode Then
                Try
                    draft = LabResultService.ReadDraft(Context, CurrentUser)
                Catch ex As UnauthorizedAccessException
                    draft = Nothing
                End Try
            End If
            ' Three sources: a stored draft (a correction in progress when a report already
            ' exists), the published report, or an empty template.
            If draft IsNot Nothing Then
                editingCorrection = currentReportId > 0
                BindTemplateRows(template, draft)
                Dim draftSpecimenSelected = selectableSpecimens.Rows.Cast(Of DataRow)().Any(Function(row) Convert.ToInt64(row("IDNumber"), Globalization.CultureInfo.InvariantCulture) = draft.SpecimenID)
                ' The draft's specimen is kept only if it is still selectable; otherwise a single
                ' remaining specimen is picked. For example, if the draft named specimen 42, now
                ' rejected, and 57 is the only selectable one, 57 is chosen; with two or more
                ' choices the selector is left empty.
                SpecimenSelector.EditValue = If(draftSpecimenSelected, CObj(draft.SpecimenID), If(selectableSpecimens.Rows.Count = 1, CObj(selectableSpecimens.Rows(0)("IDNumber")), Nothing))
                TestDate.EditValue = draft.TestDate
                MethodEditor.Text = draft.Method
                NarrativeEditor.Text = draft.NarrativeResult
            ElseIf currentReportId > 0 Then
                publishedReport = LabResultService.ReadReport(Context.ConnectionString, currentReportId, CurrentUser)
                BindPublishedRows(publishedReport)
                SpecimenSelector.EditValue = publishedReport.SpecimenID
                TestDate.EditValue = publishedReport.TestDate
                MethodEditor.Text = publishedReport.Method
                NarrativeEditor.Text = publishedReport.NarrativeResult
            Else
                BindTemplateRows(template, Nothing)
                If selectableSpecimens.Rows.Count = 1 Then SpecimenSelector.EditValue = selectableSpecimens.Rows(0)("IDNumber")
            End If
            ' Reference ranges are recomputed only for new or correction work; a published view
            ' keeps the ExpectedText stored with each value.
            If currentReportId = 0 OrElse editingCorrection Then RefreshExpected()
            Dim allowed = MedicalServicePermissions.IsAllowed("Document", CurrentUser, Context.EiadaNo)
            ' A read-only service can still be edited when a correction is in progress on a
            ' Completed service.
            Dim editable = Not Context.IsReadOnly OrElse (editingCorrection AndAlso Context.Status = "Completed")
            ' Example: a published report with no draft gives currentReportId > 0 and
            ' editingCorrection False, so canEdit is False and the grid stays locked until a
            ' correction starts.
            Dim canEdit = Not ReadOnlyMode AndAlso allowed AndAlso editable AndAlso (currentReportId = 0 OrElse editingCorrection)
            SetEditable(canEdit)
            ' Per-line sign-off belongs to its own permission and to the
            ' published state.
            ColApprove.Visible = publishedReport IsNot Nothing AndAlso Not ReadOnlyMode AndAlso MedicalServicePermissions.IsAllowed("Approve", CurrentUser, Context.EiadaNo)
            ' Moving the column to VisibleColumns.Count places it last among the visible columns.
            If ColApprove.Visible Then ColApprove.VisibleIndex = View.VisibleColumns.Count
            Dim deviceGuidance = String.Empty
            Dim deviceGuidanceIsWarning = False
            Dim deviceBound = False
            ' A pending device hand-off pre-populates the result grid of a new
            ' result, together with its specimen and test date.
            If canEdit AndAlso Not RequestMode AndAlso draft Is Nothing AndAlso currentReportId = 0 Then
                Try
                    Dim pending = LabDeviceIngestService.ReadPendingDraft(Context, CurrentUser)
                    If pending IsNot Nothing Then
                        BindTemplateRows(template, pending.Draft)
                        deviceBound = True
                        ' The device may name a specimen that is not among the selectable ones, so
                        ' it is added first so that the selector can show the value set next.
                        EnsureSpecimenChoice(pending.Draft.SpecimenID)
                        SpecimenSelector.EditValue = pending.Draft.SpecimenID
                        TestDate.EditValue = pending.Draft.TestDate
                        deviceResultIds.AddRange(pending.Draft.DeviceResultIds)
                        RefreshExpected()
                        deviceGuidance = $"حُمّلت {pending.ValueCount.ToString(Globalization.CultureInfo.CurrentCulture)} قيمة من جهاز {pending.InstrumentName} على الأنبوب {pending.SpecimenCode}؛ راجعها ثم احفظ." &
                                         If(pending.NeedsLink, " سيُربط التحليل بهذا الأنبوب عند الحفظ.", "") &
                                         DeviceNotesText(pending)
                        ' The notes text is built a second time only to decide the warning state:
                        ' any notes or device ranges turn the guidance into a warning.
                        deviceGuidanceIsWarning = DeviceNotesText(pending).Length > 0
                    End If
                Catch ex As Exception
                    ' If the failure came after the device values were bound, they stay in the
                    ' grid and the user is warned; if reading the hand-off itself failed, nothing
                    ' is shown.
                    deviceGuidance = If(deviceBound, "تعذر إكمال قيم الجهاز؛ راجعها ثم احفظ: " & ex.Message, String.Empty)
                    deviceGuidanceIsWarning = deviceBound
                End Try
            End If

            ' Runs while binding is still set, because FocusedFieldChanged ignores focus changes
            ' made during rebinds.
            LoadAssayForFocusedRow()
            ' SetEditable already set this to canEdit; here it is narrowed further to users
            ' holding the Complete permission.
            BtnPublish.Enabled = canEdit AndAlso MedicalServicePermissions.IsAllowed("Complete", CurrentUser, Context.EiadaNo)
            BtnStartSpecimen.Visible = False
            ' Correction is offered only for a Completed service with a published report, no
            ' correction already under way, outside read-only mode, and with the Document
            ' permission.
            BtnCorrect.Enabled = Not ReadOnlyMode AndAlso currentReportId > 0 AndAlso Context.Status = "Completed" AndAlso Not editingCorrection AndAlso MedicalServicePermissions.IsAllowed("Document", CurrentUser, Context.EiadaNo)
            ' A published report can be previewed only once approved; with a correction draft
            ' open, publishedReport is Nothing, so any existing report can be previewed.
            BtnPreview.Enabled = currentReportId > 0 AndAlso (publishedReport Is Nothing OrElse publishedReport.IsApproved)
            BtnRevisions.Enabled = currentReportId > 0
            ' The status strip may only speak of result entry; the state of the
            ' requesting order itself belongs to the request screen.
            Dim message As String
            ' The status message is chosen by permission, then by whether the service is closed,
            ' then by specimen availability, then by draft, correction or published state.
            If allowed OrElse ReadOnlyMode Then
                If Not Context.IsReadOnly OrElse publishedReport IsNot Nothing OrElse editingCorrection Then
                    If selectableSpecimens.Rows.Count <> 0 Then
                        If editingCorrection Then
                            message = "تعديل قيد الإعداد؛ راجع القيم ثم احفظ."
                        ElseIf publishedReport Is Nothing Then
                            message = If(draft IsNot Nothing, "مسودة محفوظة؛ راجع النتائج ثم أتحها للطباعة.", "أدخل النتائج والملاحظات؛ ترك الحقل فارغاً لا يعني نتيجة طبيعية.")
                        Else
                            ' Shows who entered the result (name, or the numeric id when the name
                            ' is blank) and the publish time read as UTC and shown in local time;
                            ' the tail says whether typing will start a correction.
                            message = $"حُفظت بواسطة {If(Not String.IsNullOrWhiteSpace(publishedReport.EnteredByName), publishedReport.EnteredByName, publishedReport.EnteredBy.ToString(Globalization.CultureInfo.CurrentCulture))} | {If(publishedReport.PublishedAt.HasValue, Date.SpecifyKind(publishedReport.PublishedAt.Value, DateTimeKind.Utc).ToLocalTime().ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.CurrentCulture), "")}" & If(CanCorrectDirectly(), " | اكتب في خانة النتيجة لتعديلها", " | للقراءة فقط")
                        End If
                    Else
                        message = "أدخل النتيجة؛ يُنشأ رقم تتبع للعينة عند الحفظ دون تسجيل جمعها."
                    End If
                Else
                    message = "هذه الخدمة مغلقة؛ لا يمكن بدء نتيجة جديدة لها."
                End If
            Else
                message = "هذه الخدمة للعرض فقط؛ راجع صلاحية إدخال نتائج القسم."
            End If
            ' State for the main message: "error" when the user lacks permission or the service is
            ' closed with nothing published; otherwise "published" when a published report is
            ' shown and "ready" when it is not.
            Dim documentGuidance = If(allowed, If(Not Context.IsReadOnly OrElse publishedReport IsNot Nothing OrElse editingCorrection, If(publishedReport Is Nothing, "ready", "published"), "error"), "error")
            SetGuidance(message, documentGuidance)
            ' Device guidance is set after the document message, so it is what remains in the
            ' status label.
            If deviceGuidance.Length > 0 Then SetGuidance(deviceGuidance, If(deviceGuidanceIsWarning, "sample", "ready"))
            ' With no selectable specimen and nothing published, the first rejected specimen, if
            ' any, replaces the status with its rejection guidance.
            If selectableSpecimens.Rows.Count = 0 AndAlso publishedReport Is Nothing Then
                ' Rejected specimens surface here: their reference code must not
                ' vanish silently and their defect must be named precisely.
                Dim rejectedSpecimen = specimens.Rows.Cast(Of DataRow)().FirstOrDefault(Function(item) Convert.ToString(item("SpecimenStatus"), Globalization.CultureInfo.InvariantCulture) = "Rejected")
                If rejectedSpecimen IsNot Nothing Then SetGuidance(FrmLabWorklist.RejectedGuidance(rejectedSpecimen), "sample")
            End If
            ' Only device-filled values count as unsaved at load, since they exist in the grid but
            ' not yet in storage; every other load starts clean.
            dirty = deviceGuidance.Length > 0
        Catch ex As Exception
            ' Any failure leaves the editor locked and reports the reason; RequestLoaded then
            ' returns False.
            loadFailed = True
            SetEditable(False)
            SetGuidance("تعذر تحميل نتيجة المختبر: " & ex.Message, "error")
        Finally
            ' Cleared in Finally so a failed load does not leave change handlers muted.
            binding = False
        End Try
    End Sub

    Private Sub LoadPreviousResults()
        Try
            ' Asks for five previous results; the returned rows are per value, not per report.
            Dim previous = LabResultService.ReadPreviousResults(Context, CurrentUser, 5)
            PreviousGrid.DataSource = previous
            ' The header counts distinct ReportID values: for example, three reports with four
            ' values each give 12 rows and a count of 3.
            Dim count = previous.AsEnumerable().Select(Function(row) Convert.ToInt64(row("ReportID"), Globalization.CultureInfo.InvariantCulture)).Distinct().Count()
            PreviousPanel.Text = "التحاليل السابقة للمريض (" & count.ToString(Globalization.CultureInfo.CurrentCulture) & ")"
            PreviousPanel.Visible = previous.Rows.Count > 0
        Catch
            PreviousGrid.DataSource = Nothing
            PreviousPanel.Visible = False
        End Try
    End Sub

    Private Sub SetEditable(value As Boolean)
        ' The grid's Editable flag is what RequestEditable, DirectCorrectionKeyPress and the
        ' change handlers later check to tell a locked view from an editable one.
        View.OptionsBehavior.Editable = value
        ColUnit.OptionsColumn.AllowEdit = value
        ColExpected.OptionsColumn.AllowEdit = value
        SpecimenSelector.Properties.ReadOnly = Not value
        TestDate.Properties.ReadOnly = Not value
        MethodEditor.Properties.ReadOnly = Not value
        NarrativeEditor.Properties.ReadOnly = Not value
        ' Saving a draft also needs the Complete permission; the Context check covers a load that
        ' failed before the context was read.
        BtnSaveDraft.Enabled = value AndAlso Context IsNot Nothing AndAlso MedicalServicePermissions.IsAllowed("Complete", CurrentUser, Context.EiadaNo)
        ' LoadEditor and CorrectClicked narrow this afterwards with the Complete permission.
        BtnPublish.Enabled = value
        ProfileSelector.Properties.ReadOnly = Not value
        LotSelector.Properties.ReadOnly = Not value
        BtnApplyAssay.Enabled = value
    End Sub

    Private Sub SetGuidance(message As String, state As String)
        ' Hosts get only a boolean error flag; the finer state reaches only the form's own status
        ' label.
        RaiseEvent GuidanceChanged(message, state = "error")
        ' Mapping: "error" to Failure, "sample" to Warning, "published" to Success, and anything
        ' else, including "ready", to Information.
        SilaLabChrome.SetGuidance(StatusLabel, message, If(state = "error", LabGuidanceKind.Failure, If(state = "sample", LabGuidanceKind.Warning, If(state = "published", LabGuidanceKind.Success, LabGuidanceKind.Information))))
    End Sub

    Private Sub MoreActionsClicked(sender As Object, e As EventArgs) Handles BtnMoreActions.Click
        ' The menu copies the buttons' enabled state each time it opens, so it follows later
        ' changes made by LoadEditor.
        MenuCorrect.Enabled = BtnCorrect.Enabled
        MenuRevisions.Enabled = BtnRevisions.Enabled
        ' The menu opens directly below the button.
        ActionsMenu.Show(BtnMoreActions, New Point(0, BtnMoreActions.Height))
    End Sub

    Private Sub MenuClicked(sender As Object, e As EventArgs) Handles MenuCorrect.Click, MenuRevisions.Click
        If sender Is MenuCorrect Then
            CorrectClicked(sender, e)
        Else
            RevisionsClicked(sender, e)
        End If
    End Sub

    Private Sub StartSpecimenClicked(sender As Object, e As EventArgs) Handles BtnStartSpecimen.Click
        ' LoadEditor always hides this button and nothing in this form shows it again, so the
        ' visibility check makes the handler return unless a host has shown it.
        If ReadOnlyMode OrElse Context Is Nothing OrElse Not BtnStartSpecimen.Visible Then Return
        Try
            LabResultService.CreateSpecimen(Context, New Guid() {Context.MedicalServiceID}, CurrentUser)
            ' Reloads so the newly created specimen appears among the choices.
            LoadEditor()
        Catch ex As Exception
            SetGuidance("تعذر تسجيل العينة: " & ex.Message, "error")
        End Try
    End Sub

    Private Function NewTable() As DataTable
        ' Column order matters: BindTemplateRows and BindPublishedRows add rows by position for
        ' the first twelve columns, and later columns take their defaults or are set by name.
        Dim data As New DataTable("LabResultFields")
        data.Columns.Add("FieldKey", GetType(String))
        data.Columns.Add("TemplateFieldID", GetType(Long))
        data.Columns.Add("ProfileID", GetType(Long))
        data.Columns.Add("ReagentLotID", GetType(Long))
        data.Columns.Add("FieldLabel", GetType(String))
        data.Columns.Add("FieldKind", GetType(String))
        data.Columns.Add("UnitLabel", GetType(String))
        data.Columns.Add("GroupName", GetType(String))
        data.Columns.Add("ConfigOptions", GetType(String))
        data.Columns.Add("DisplayOrder", GetType(Integer))
        data.Columns.Add("ValueText", GetType(String))
        data.Columns.Add("ExpectedText", GetType(String))
        data.Columns.Add("ReferenceIsOverride", GetType(Boolean)).DefaultValue = False
        ' No default on purpose: DBNull means the line has no approval state, which hides its
        ' approve checkbox and blocks toggling.
        data.Columns.Add("LineApproved", GetType(Boolean))
        data.Columns.Add("LineApprovedBy", GetType(String)).DefaultValue = ""
        data.Columns.Add("DefaultUnitLabel", GetType(String)).DefaultValue = ""
        Return data
    End Function

    ''' <summary>
    ''' Builds one row per template field, taking value, unit, assay and reference override from the
    ''' draft when one is given; with no draft every row is blank.
    ''' </summary>
    Private Sub BindTemplateRows(source As LabTemplateDefinition, draft As LabResultDraft)
        table = NewTable()
        For Each field In source.Fields
            Dim value As String = Nothing
            ' A missing key leaves value as Nothing, which is stored as an empty string.
            If draft IsNot Nothing Then draft.Values.TryGetValue(field.FieldKey, value)
            Dim unit = field.UnitLabel
            Dim customUnit As String = Nothing
            ' A unit saved in the draft replaces the template unit for that field.
            If draft IsNot Nothing AndAlso draft.Units.TryGetValue(field.FieldKey, customUnit) Then unit = customUnit
            ' Nothing assigned to a Long is 0, so fields with no stored profile or lot keep 0,
            ' meaning unspecified.
            Dim assayProfileId As Long = Nothing
            Dim reagentLotId As Long = Nothing
            If draft IsNot Nothing Then
                draft.Profiles.TryGetValue(field.FieldKey, assayProfileId)
                draft.ReagentLots.TryGetValue(field.FieldKey, reagentLotId)
            End If
            ' ExpectedText starts empty; an override below or a later RefreshExpected fills it.
            table.Rows.Add(field.FieldKey, field.IDNumber, assayProfileId, reagentLotId, field.FieldLabel, field.FieldKind, If(unit, ""), field.GroupName, field.ConfigOptions, field.DisplayOrder, If(value, ""), "")
            ' The field's default unit travels with the row so the unit editor's
            ' choice list can always return to it.
            table.Rows(table.Rows.Count - 1)("DefaultUnitLabel") = If(field.DefaultUnitLabel, "")
            Dim reference As LabReferenceOverride = Nothing
            If draft IsNot Nothing AndAlso draft.References.TryGetValue(field.FieldKey, reference) Then
                ' A reference override only fits the unit it was authored for;
                ' any other unit starts from the catalog reference again.
                Dim row = table.Rows(table.Rows.Count - 1)
                ' Example: an override written for mg/dL with the row now in mmol/L is dropped,
                ' and the row stays a non-override so RefreshExpected fills in the catalog range.
                If reference IsNot Nothing AndAlso String.Equals(reference.UnitLabel, If(unit, ""), StringComparison.Ordinal) Then
                    row("ExpectedText") = reference.ExpectedText
                    row("ReferenceIsOverride") = True
                End If
            End If
        Next
        ' Setting the data source only after all rows are added means the grid sees the finished
        ' table.
        Grid.DataSource = table
    End Sub

    Private Sub BindPublishedRows(report As LabResultRecord)
        ' Published rows get TemplateFieldID 0, so no assay choices are offered, and FieldKind
        ' "LabelText", so the plain text editor applies and the unit cannot be edited.
        table = NewTable()
        For Each value In report.Values
            Dim row = table.Rows.Add(value.FieldKey, 0L, value.ProfileID, value.ReagentLotID, value.FieldLabel, "LabelText", value.UnitLabel, value.GroupName, "", value.DisplayOrder, value.ValueText, value.ExpectedText)
            ' Only lines with a value get an approval state; empty lines keep DBNull and show no
            ' approve checkbox.
            If Not String.IsNullOrWhiteSpace(value.ValueText) Then
                row("LineApproved") = value.IsApproved
                ' The approver name is shown only for real approvals, not for approvals flagged as
                ' coming from an upgrade.
                row("LineApprovedBy") = If(value.IsApproved AndAlso Not value.ApprovalFromUpgrade, If(value.ApprovedByName, ""), "")
            End If
        Next
        Grid.DataSource = table
    End Sub

    ''' <summary>Raised after a published row was approved (or un-approved) through
    ''' the editor's own per-line approve cell and the editor reloaded.</summary>
    Public Event ApprovalChanged()

    Private Sub LineCellClick(sender As Object, e As RowCellClickEventArgs) Handles View.RowCellClick
        ' Clicks toggle approval only on the visible approve column of a published, non-correction
        ' view, and only on data rows.
        If Equals(e.Column, ColApprove) AndAlso ColApprove.Visible AndAlso e.RowHandle >= 0 AndAlso currentReportId > 0 AndAlso Not editingCorrection Then
            Dim row As DataRow = View.GetDataRow(e.RowHandle)
            If row Is Nothing OrElse row.IsNull("LineApproved") Then Return
            ' The click is marked handled before the toggle so the grid does not also flip the
            ' cell value itself.
            e.Handled = True
            Try
                Dim message = FrmLabRequestEditor.ToggleLineApproval(Me, Context, currentReportId, Convert.ToString(row("FieldKey"), Globalization.CultureInfo.InvariantCulture), Convert.ToString(row("FieldLabel"), Globalization.CultureInfo.CurrentCulture), CBool(row("LineApproved")), CurrentUser)
                ' An empty message means nothing changed, so the editor is not reloaded.
                If message.Length = 0 Then Return
                ' The editor reloads first to show the new approval state; the guidance is set
                ' afterwards so the reload's own status message does not replace it.
                LoadEditor()
                SetGuidance(message, "published")
                RaiseEvent ApprovalChanged()
            Catch ex As Exception
                SetGuidance("تعذرت مصادقة السطر: " & ex.Message, "error")
            End Try
        End If
    End Sub


    Private Sub RefreshExpected()
        ' Returns without doing anything when there is no table, no context or no test date.
        If table Is Nothing OrElse Context Is Nothing OrElse TestDate.EditValue Is Nothing OrElse Convert.IsDBNull(TestDate.EditValue) Then Return
        Dim date_ As Date = Convert.ToDateTime(TestDate.EditValue, Globalization.CultureInfo.CurrentCulture).Date
        Dim units As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Dim profiles As New Dictionary(Of String, Long)(StringComparer.Ordinal)
        For Each row As DataRow In table.Rows
            Dim key = Convert.ToString(row("FieldKey"), Globalization.CultureInfo.InvariantCulture)
            ' Units are trimmed and keyed by FieldKey; if two rows share a key, the later row
            ' wins.
            units(key) = Convert.ToString(row("UnitLabel"), Globalization.CultureInfo.CurrentCulture).Trim()
            profiles(key) = Convert.ToInt64(row("ProfileID"), Globalization.CultureInfo.InvariantCulture)
        Next
        ' One service call returns the expected text for every field, based on the test date, the
        ' trimmed method text and each field's unit and profile.
        Dim expected = LabResultService.ReadExpectedForProfiles(Context, date_, MethodEditor.Text.Trim(), CurrentUser, units, profiles)
        refreshingExpected = True
        Try
            For Each row As DataRow In table.Rows
                ' Rows with a reference override keep their text; every other row gets the catalog
                ' value, or an empty string when the service has none for its key.
                If Not CBool(row("ReferenceIsOverride")) Then
                    Dim value As String = Nothing
                    expected.TryGetValue(Convert.ToString(row("FieldKey"), Globalization.CultureInfo.InvariantCulture), value)
                    row("ExpectedText") = If(value, "")
                End If
            Next
        Finally
            refreshingExpected = False
        End Try
    End Sub

    Private Function BuildDraft() As LabResultDraft
        ' Commits any open cell edit to the table first, otherwise the value being typed would be
        ' left out of the draft.
        View.CloseEditor()
        View.UpdateCurrentRow()
        If TestDate.EditValue Is Nothing OrElse Convert.IsDBNull(TestDate.EditValue) Then Throw New ArgumentException("حدد تاريخ التحليل.")
        ' No selected specimen becomes SpecimenID 0.
        Dim result As New LabResultDraft With {.SpecimenID = If(SpecimenSelector.EditValue Is Nothing OrElse Convert.IsDBNull(SpecimenSelector.EditValue), 0L, Convert.ToInt64(SpecimenSelector.EditValue, Globalization.CultureInfo.InvariantCulture))}
        result.TestDate = Convert.ToDateTime(TestDate.EditValue, Globalization.CultureInfo.CurrentCulture).Date
        result.Method = MethodEditor.Text.Trim()
        result.NarrativeResult = NarrativeEditor.Text.Trim()
        For Each row As DataRow In table.Rows
            Dim key = Convert.ToString(row("FieldKey"), Globalization.CultureInfo.InvariantCulture)
            result.Values(key) = If(row.IsNull("ValueText"), "", Convert.ToString(row("ValueText"), Globalization.CultureInfo.CurrentCulture))
            result.Units(key) = If(row.IsNull("UnitLabel"), "", Convert.ToString(row("UnitLabel"), Globalization.CultureInfo.CurrentCulture).Trim())
            ' An override is saved together with the row's current unit, which BindTemplateRows
            ' later compares to decide whether the override still applies.
            If CBool(row("ReferenceIsOverride")) Then result.References(key) = New LabReferenceOverride With {.UnitLabel = result.Units(key), .ExpectedText = Convert.ToString(row("ExpectedText"), Globalization.CultureInfo.CurrentCulture)}
            result.Profiles(key) = Convert.ToInt64(row("ProfileID"), Globalization.CultureInfo.InvariantCulture)
            result.ReagentLots(key) = Convert.ToInt64(row("ReagentLotID"), Globalization.CultureInfo.InvariantCulture)
        Next
        ' Device ids are attached to every built draft, so they travel with both saves and host
        ' exports.
        result.DeviceResultIds.AddRange(deviceResultIds)
        Return result
    End Function

    ''' <summary>
    ''' Review notes of a device hand-off: the instrument's own notes plus its
    ''' reference ranges, each with its unit, unless a note already names the range.
    ''' </summary>
    Friend Shared Function DeviceNotesText(device As LabDevicePendingDraft) As String
        ' Returns an empty string for no device, otherwise a space followed by the joined parts,
        ' so it can be appended straight after a sentence.
        If device Is Nothing Then Return String.Empty
        Dim parts As New List(Of String)
        ' Notes are trimmed, blank ones are dropped and exact duplicates removed.
        If device.Notes IsNot Nothing Then parts.AddRange(device.Notes.Where(Function(note) Not String.IsNullOrWhiteSpace(note)).Select(Function(note) note.Trim()).Distinct())
        If device.DeviceReferences IsNot Nothing Then
            For Each reference In device.DeviceReferences
                Dim expected = If(reference.Value Is Nothing, "", If(reference.Value.ExpectedText, "").Trim())
                ' A device range is skipped when it is blank or already appears inside an earlier
                ' part; for example, a note containing "4.0-10.0" suppresses a reference whose
                ' expected text is "4.0-10.0".
                If expected.Length = 0 OrElse parts.Any(Function(note) note.Contains(expected)) Then Continue For
                Dim unit = If(reference.Value.UnitLabel, "").Trim()
                parts.Add($"معدل الجهاز لـ {reference.Key}{If(unit.Length > 0, " (" & unit & ")", "")}: {expected}")
            Next
        End If
        Return If(parts.Count = 0, String.Empty, " " & String.Join(" ", parts))
    End Function

    ''' <summary>Adds a device-chosen specimen to the specimen selector when it is
    ''' not yet among its choices.</summary>
    Private Sub EnsureSpecimenChoice(specimenId As Long)
        Dim wantedId = specimenId
        ' Ids of 0 or below mean no specimen, so nothing is added.
        If wantedId <= 0 Then Return
        Dim choices = TryCast(SpecimenSelector.Properties.DataSource, DataTable)
        ' Does nothing unless the selector's source is a DataTable with an IDNumber column, such
        ' as the one LoadEditor builds.
        If choices Is Nothing OrElse Not choices.Columns.Contains("IDNumber") Then Return
        If choices.AsEnumerable().Any(Function(row) Convert.ToInt64(row("IDNumber"), Globalization.CultureInfo.InvariantCulture) = wantedId) Then Return
        Try
            Dim record = LabResultService.ReadSpecimenLabel(Context.ConnectionString, wantedId, CurrentUser)
            Dim row = choices.NewRow()
            row("IDNumber") = record.IDNumber
            ' Only columns present in the selector table are copied, so a smaller schema still
            ' accepts the row.
            If choices.Columns.Contains("AccessionNo") Then row("AccessionNo") = record.AccessionNo
            If choices.Columns.Contains("AccessionText") Then row("AccessionText") = record.AccessionText
            If choices.Columns.Contains("SampleCode") Then row("SampleCode") = record.SampleCode
            If choices.Columns.Contains("SpecimenStatus") Then row("SpecimenStatus") = record.SpecimenStatus
            choices.Rows.Add(row)
        Catch ex As Exception
            ' A failed lookup only writes a trace warning with the exception type; the selector
            ' then has no entry for that specimen.
            Trace.TraceWarning("Lab device specimen choice: " & ex.GetType().Name)
        End Try
    End Sub

    Public ReadOnly Property RequestEditable As Boolean
        Get
            ' Mirrors the grid's Editable flag, which only SetEditable changes.
            Return View.OptionsBehavior.Editable
        End Get
    End Property

    Public ReadOnly Property RequestDirty As Boolean
        Get
            ' Changes count only while editable, so a locked published view never reports unsaved
            ' work to the host.
            Return dirty AndAlso RequestEditable
        End Get
    End Property

    Public ReadOnly Property RequestReportId As Long
        Get
            Return currentReportId
        End Get
    End Property

    Public ReadOnly Property RequestHasValues As Boolean
        Get
            If table Is Nothing Then Return False
            ' An editing cell still holds its value until the view commits it.
            View.CloseEditor()
            View.UpdateCurrentRow()
            ' True when any field has a non-blank result; units, method and narrative are not
            ' counted.
            Return table.Rows.Cast(Of DataRow)().Any(Function(row) Not String.IsNullOrWhiteSpace(Convert.ToString(row("ValueText"), Globalization.CultureInfo.CurrentCulture)))
        End Get
    End Property

    Public Function ExportRequestDraft() As LabResultDraft
        ' Refuses export from a locked view; the correction reason is attached so the host can
        ' pass it back to ImportRequestDraft.
        If Not RequestEditable Then Throw New InvalidOperationException("هذه النتيجة للقراءة فقط.")
        Dim result = BuildDraft()
        result.CorrectionReason = requestCorrectionReason
        Return result
    End Function

    Public Sub ImportRequestDraft(draft As LabResultDraft)
        ' Ignored for a null draft, in read-only mode or after a failed load.
        If draft Is Nothing OrElse ReadOnlyMode OrElse loadFailed Then Return
        If Not RequestEditable Then
            ' A published result opens read-only; an already sanctioned correction
            ' carries its reason with it and may silently reopen for editing.
            If Not RequestMode OrElse currentReportId <= 0 OrElse Context Is Nothing OrElse Context.Status <> "Completed" OrElse String.IsNullOrWhiteSpace(draft.CorrectionReason) OrElse Not MedicalServicePermissions.IsAllowed("Document", CurrentUser, Context.EiadaNo) OrElse Not MedicalServicePermissions.IsAllowed("Complete", CurrentUser, Context.EiadaNo) Then Return
            editingCorrection = True
            SetEditable(True)
        End If
        ' binding mutes MarkDirty and the other handlers while the grid and selectors are rebuilt.
        binding = True
        Try
            BindTemplateRows(template, draft)
            ' The draft's device ids replace the current ones rather than adding to them.
            deviceResultIds.Clear()
            deviceResultIds.AddRange(draft.DeviceResultIds)
            ' Only device-sourced drafts may bring a specimen that is not yet selectable.
            If draft.DeviceResultIds.Count > 0 Then EnsureSpecimenChoice(draft.SpecimenID)
            ' SpecimenID 0 clears the selector instead of selecting a missing id.
            SpecimenSelector.EditValue = If(draft.SpecimenID = 0, CType(Nothing, Object), draft.SpecimenID)
            TestDate.EditValue = draft.TestDate
            MethodEditor.Text = draft.Method
            NarrativeEditor.Text = draft.NarrativeResult
            requestCorrectionReason = draft.CorrectionReason
            RefreshExpected()
            ' An imported draft always counts as unsaved.
            dirty = True
            If currentReportId > 0 Then SetGuidance("تعديل نتيجة محفوظة؛ احفظ لتثبيتها.", "ready")
        Finally
            binding = False
        End Try
    End Sub

    Private Function CanCorrectDirectly() As Boolean
        ' All conditions must hold: not read-only, a successful load, a published report, a
        ' Completed service, and both the Document and Complete permissions.
        Return Not ReadOnlyMode AndAlso Not loadFailed AndAlso currentReportId > 0 AndAlso Context IsNot Nothing AndAlso Context.Status = "Completed" AndAlso MedicalServicePermissions.IsAllowed("Document", CurrentUser, Context.EiadaNo) AndAlso MedicalServicePermissions.IsAllowed("Complete", CurrentUser, Context.EiadaNo)
    End Function

    ''' <summary>Announces that an authorized, completed result opened for editing,
    ''' so the request card can restage its save command.</summary>
    Public Event CorrectionStarted()

    ''' <summary>Builds the corrective draft for a completed result: the published
    ''' values of the template's current fields carried as a draft under a
    ''' correction reason. The published version stays untouched until the
    ''' correction is saved.</summary>
    Friend Shared Function CorrectionDraft(context As MedicalServiceContext, reportId As Long, source As LabTemplateDefinition, user As Long) As LabResultDraft
        Dim report = LabResultService.ReadReport(context.ConnectionString, reportId, user)
        ' The fixed non-blank reason lets ImportRequestDraft accept the draft on its reopening
        ' path.
        Dim result As New LabResultDraft With {.SpecimenID = report.SpecimenID, .TestDate = report.TestDate, .Method = report.Method, .NarrativeResult = report.NarrativeResult, .CorrectionReason = "تعديل النتيجة"}
        ' Only fields still present in the template are carried over; fields added since have no
        ' entry and start blank in BindTemplateRows.
        Dim currentKeys As New HashSet(Of String)(source.Fields.Select(Function([field]) [field].FieldKey), StringComparer.Ordinal)
        For Each value In report.Values
            If Not currentKeys.Contains(value.FieldKey) Then Continue For
            result.Values(value.FieldKey) = value.ValueText
            result.Units(value.FieldKey) = value.UnitLabel
            ' Overrides keep their original unit, so BindTemplateRows keeps them only while the
            ' unit is unchanged.
            If value.ReferenceIsOverride Then result.References(value.FieldKey) = New LabReferenceOverride With {.UnitLabel = value.UnitLabel, .ExpectedText = value.ExpectedText}
            result.Profiles(value.FieldKey) = value.ProfileID
            result.ReagentLots(value.FieldKey) = value.ReagentLotID
        Next
        Return result
    End Function

    ''' <summary>Opens corrective editing for the request workflow; the published
    ''' value is preserved by storing the edit as a separate complete version.</summary>
    Public Function BeginRequestCorrection() As Boolean
        ' Returns False without side effects when direct correction is not allowed or no template
        ' was read.
        If Not CanCorrectDirectly() OrElse template Is Nothing Then Return False
        Dim draft = CorrectionDraft(Context, currentReportId, template, CurrentUser)
        ' Unlocking first makes ImportRequestDraft take its editable path, so the draft is bound
        ' even outside request mode.
        SetEditable(True)
        ImportRequestDraft(draft)
        ' The editable path of ImportRequestDraft does not set this flag, so it is set here after
        ' the import.
        editingCorrection = True
        BtnCorrect.Enabled = False
        SetGuidance("تعديل نتيجة محفوظة؛ احفظ لتثبيتها.", "ready")
        ' Lets the host restage its save command; the form does not wait for any reply.
        RaiseEvent CorrectionStarted()
        Return True
    End Function

    ''' <summary>Starts direct corrective editing once the operator writes into a
    ''' published value's result or unit cell, then places the caret inside that cell.</summary>
    Private Sub DirectCorrectionKeyPress(sender As Object, e As KeyPressEventArgs) Handles View.KeyPress
        ' Acts only on a locked, bound grid and only for printable, non-space keys; otherwise the
        ' key is handled normally.
        If binding OrElse table Is Nothing OrElse View.OptionsBehavior.Editable OrElse Not IsDirectEditKey(e.KeyChar) Then Return
        Dim column = View.FocusedColumn
        ' A published grid starts locked: the correction unlocks it, the field is
        ' focused again and the original key press then opens the editor.
        If Equals(column, ColResult) OrElse Equals(column, ColUnit) Then
            Dim row = View.GetFocusedDataRow()
            If row Is Nothing Then Return
            Dim fieldKey = Convert.ToString(row("FieldKey"), Globalization.CultureInfo.InvariantCulture)
            Try
                ' A refused correction leaves the key unhandled and the grid locked.
                If Not BeginRequestCorrection() Then Return
                ' FocusField focuses the row again by key, since the rebind replaced the grid's
                ' rows.
                FocusField(fieldKey)
                ' The correction rebinds the grid, so the key press is replayed only
                ' once the original row is focused again.
                View.CloseEditor()
                Dim focused = View.GetFocusedDataRow()
                ' The key is replayed only when the focused row is the same field the user typed
                ' into.
                If focused IsNot Nothing AndAlso String.Equals(Convert.ToString(focused("FieldKey"), Globalization.CultureInfo.InvariantCulture), fieldKey, StringComparison.Ordinal) Then
                    View.FocusedColumn = column
                    Try
                        ' Opening the editor with the original key event puts the typed character
                        ' into the cell; if that throws, a plain ShowEditor still opens the cell.
                        View.ShowEditorByKeyPress(e)
                    Catch ex As Exception
                        System.Diagnostics.Trace.TraceWarning("Lab direct edit key: " & ex.GetType().Name)
                        View.ShowEditor()
                    End Try
                End If
                ' Marked handled so the original key press is not processed a second time.
                e.Handled = True
            Catch ex As Exception
                SetGuidance("تعذر بدء تعديل النتيجة: " & ex.Message, "error")
            End Try
        End If
    End Sub

    Friend Shared Function IsDirectEditKey(typed As Char) As Boolean
        ' For example, 'a' or '5' count as edit keys, while Backspace, Tab, Enter and the space
        ' bar do not.
        Return Not Char.IsControl(typed) AndAlso Not Char.IsWhiteSpace(typed)
    End Function

    Private Shared Function SelectorId(value As Object) As Long
        ' Nothing and DBNull both become 0, meaning no selection.
        Return If(value Is Nothing OrElse Convert.IsDBNull(value), 0L, Convert.ToInt64(value, Globalization.CultureInfo.InvariantCulture))
    End Function

    Private Sub FocusedFieldChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles View.FocusedRowChanged
        ' Focus changes during rebinds are ignored; LoadEditor loads the assay choices once at its
        ' end.
        If binding Then Return
        LoadAssayForFocusedRow()
    End Sub

    Private Sub LoadAssayForFocusedRow()
        assayBinding = True
        Try
            Dim row = View.GetFocusedDataRow()
            ' The selectors are cleared first so a previous field's choices never remain visible
            ' for the new field.
            ProfileSelector.Properties.DataSource = Nothing
            LotSelector.Properties.DataSource = Nothing
            ProfileSelector.EditValue = Nothing
            LotSelector.EditValue = Nothing
            SelectedFieldLabel.Text = If(row Is Nothing, "اختر حقلاً", Convert.ToString(row("FieldLabel"), Globalization.CultureInfo.CurrentCulture))
            ' Assay choices are only offered for an editable template field.
            If row Is Nothing OrElse Context Is Nothing OrElse Not View.OptionsBehavior.Editable Then Return
            Dim fieldId = Convert.ToInt64(row("TemplateFieldID"), Globalization.CultureInfo.InvariantCulture)
            ' Published rows carry TemplateFieldID 0, so they get no assay choices.
            If fieldId <= 0 Then Return
            ProfileSelector.Properties.DataSource = LabResultService.ReadAssayProfiles(Context, fieldId, CurrentUser)
            Dim profileId = Convert.ToInt64(row("ProfileID"), Globalization.CultureInfo.InvariantCulture)
            ' A field with no stored profile shows the profile list but no lots.
            If profileId <= 0 Then Return
            ProfileSelector.EditValue = profileId
            ReloadLots(profileId)
            Dim lotId = Convert.ToInt64(row("ReagentLotID"), Globalization.CultureInfo.InvariantCulture)
            ' The stored lot is selected only after ReloadLots has filled the lot list for the
            ' profile.
            If lotId > 0 Then LotSelector.EditValue = lotId
        Catch ex As Exception
            SetGuidance("تعذر تحميل طرق الحقل: " & ex.Message, "error")
        Finally
            assayBinding = False
        End Try
    End Sub

    Private Sub ReloadLots(profileId As Long)
        LotSelector.Properties.DataSource = Nothing
        LotSelector.EditValue = Nothing
        If profileId > 0 Then
            Dim lots = LabResultService.ReadAssayLots(Context, profileId, CurrentUser)
            ' Adds a display column to the returned table in the form reagent name / lot number.
            lots.Columns.Add("LotDisplay", GetType(String))
            For Each row As DataRow In lots.Rows
                row("LotDisplay") = Convert.ToString(row("ReagentName"), Globalization.CultureInfo.CurrentCulture) & " / " & Convert.ToString(row("LotNumber"), Globalization.CultureInfo.CurrentCulture)
            Next
            LotSelector.Properties.DataSource = lots
        End If
    End Sub

    Private Sub ProfileSelectionChanged(sender As Object, e As EventArgs) Handles ProfileSelector.EditValueChanged
        ' Ignored while LoadAssayForFocusedRow fills the selectors, which loads lots itself.
        If assayBinding Then Return
        Try
            ReloadLots(SelectorId(ProfileSelector.EditValue))
        Catch ex As Exception
            SetGuidance("تعذر تحميل دفعات الكاشف: " & ex.Message, "error")
        End Try
    End Sub

    Private Sub ClearAssaySelector(sender As Object, e As ButtonPressedEventArgs) Handles ProfileSelector.ButtonClick, LotSelector.ButtonClick
        ' Assay is optional: an explicitly unspecified method/lot is a legitimate
        ' closure of that decision and must be reachable after a selection.
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Clear Then CType(sender, DevExpress.XtraEditors.LookUpEdit).EditValue = Nothing
    End Sub

    Private Sub ApplyAssayClicked(sender As Object, e As EventArgs) Handles BtnApplyAssay.Click
        ' Checks the enabled state because the handler may also be reached when the button is
        ' disabled.
        If Not BtnApplyAssay.Enabled Then Return
        Dim row = View.GetFocusedDataRow()
        If row Is Nothing Then Return
        Dim profileId = SelectorId(ProfileSelector.EditValue)
        Dim lotId = SelectorId(LotSelector.EditValue)
        ' A lot without a method is rejected before the row is touched.
        If lotId > 0 AndAlso profileId = 0 Then
            SetGuidance("اختر طريقة القياس قبل دفعة الكاشف.", "error")
            Return
        End If
        ' A selected assay must originate from this field's own option table
        ' (the selector source is scoped to it), so an override never inherits
        ' a unit or reference from another field's method.
        Dim profileRow As DataRow = Nothing
        ' The profile must be found in the selector's current source, which LoadAssayForFocusedRow
        ' filled for the focused field only.
        If profileId > 0 AndAlso TypeOf ProfileSelector.Properties.DataSource Is DataTable Then
            profileRow = CType(ProfileSelector.Properties.DataSource, DataTable).AsEnumerable().FirstOrDefault(Function(optionRow) Convert.ToInt64(optionRow("IDNumber"), Globalization.CultureInfo.InvariantCulture) = profileId)
        End If
        If profileId > 0 AndAlso profileRow Is Nothing Then
            SetGuidance("طريقة القياس غير متاحة لهذا الحقل.", "error")
            Return
        End If
        ' The chosen method travels with the result: its unit follows it and any
        ' reference override stands down.
        row("ReferenceIsOverride") = False
        row("ProfileID") = profileId
        row("ReagentLotID") = lotId
        If profileRow IsNot Nothing Then row("UnitLabel") = Convert.ToString(profileRow("UnitLabel"), Globalization.CultureInfo.CurrentCulture)
        ' Marked dirty here directly, since these are code writes to the row and not cell edits.
        dirty = True
        Try
            ' References are read again for the new unit and profile; a failure shows an error,
            ' but the row changes stay in place.
            RefreshExpected()
            SetGuidance("طُبقت الطريقة على الحقل. احفظ المسودة لتثبيت الاختيار.", "ready")
        Catch ex As Exception
            SetGuidance("تعذر قراءة المرجع: " & ex.Message, "error")
        End Try
    End Sub

    Private Sub ResultCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles View.RowCellStyle
        ' Skips group and other non-data rows, which have negative handles.
        If e.RowHandle < 0 Then Return
        Dim row = View.GetDataRow(e.RowHandle)
        If row Is Nothing Then Return
        ' The mixed-text appearance is applied only to the result, unit and expected columns.
        If Equals(e.Column, ColResult) OrElse Equals(e.Column, ColUnit) OrElse Equals(e.Column, ColExpected) Then SilaLabChrome.ApplyMixedTextCell(e.Appearance, CellText(row, e.Column))
        ' A non-empty flag from comparing the value with its expected text tints the result cell
        ' with the warning color and makes it bold.
        If Equals(e.Column, ColResult) AndAlso LabResultService.FlagFromExpected(Convert.ToString(row("ValueText"), Globalization.CultureInfo.CurrentCulture), Convert.ToString(row("ExpectedText"), Globalization.CultureInfo.CurrentCulture)).Length <> 0 Then
            e.Appearance.BackColor = FrmLabWorklist.RowTint(VelratoWorkspaceThemeHelper.WarningColor)
            e.Appearance.Options.UseBackColor = True
            e.Appearance.FontStyleDelta = Drawing.FontStyle.Bold
            e.Appearance.Options.UseFont = True
        End If
    End Sub

    Private Shared Function CellText(row As DataRow, column As DevExpress.XtraGrid.Columns.GridColumn) As String
        ' Any column other than result and unit reads ExpectedText.
        Dim fieldName As String = If(column.FieldName = "ValueText", "ValueText", If(column.FieldName = "UnitLabel", "UnitLabel", "ExpectedText"))
        Return If(Not row.IsNull(fieldName), Convert.ToString(row(fieldName), Globalization.CultureInfo.CurrentCulture), "")
    End Function

    Private Sub ChooseRepository(sender As Object, e As CustomRowCellEditEventArgs) Handles View.CustomRowCellEdit
        If table Is Nothing OrElse e.RowHandle < 0 Then Return
        Dim row = View.GetDataRow(e.RowHandle)
        If row Is Nothing Then Return
        If Equals(e.Column, ColApprove) Then
            ' Rows without an approval state get a plain text editor instead of a checkbox; rows
            ' with a state keep the column's default editor.
            If row.IsNull("LineApproved") Then e.RepositoryItem = RepoText
            Return
        ElseIf Equals(e.Column, ColUnit) Then
            e.RepositoryItem = RepoUnit
        ElseIf Equals(e.Column, ColResult) Then
            ' The editor follows the field kind; unknown kinds, including the "LabelText" used for
            ' published rows, fall back to the text editor.
            Select Case Convert.ToString(row("FieldKind"), Globalization.CultureInfo.InvariantCulture)
                Case "Numeric"
                    e.RepositoryItem = RepoText
                Case "Qualitative"
                    e.RepositoryItem = RepoQualitative
                Case "Narrative"
                    e.RepositoryItem = RepoMemo
                Case "DateText"
                    e.RepositoryItem = RepoDate
                Case Else
                    e.RepositoryItem = RepoText
            End Select
        End If
    End Sub

    Friend Shared Sub FillChoices(target As DevExpress.XtraEditors.Controls.ComboBoxItemCollection, choices As IEnumerable(Of String))
        Dim values = choices.Distinct().ToList()
        ' When the items already equal the distinct choices in the same order, the list is left
        ' untouched; for example, items mg/dL and mmol/L against the same two in the same order do
        ' nothing.
        If target.Count = values.Count AndAlso Enumerable.Range(0, values.Count).All(Function(index) String.Equals(Convert.ToString(target(index), Globalization.CultureInfo.CurrentCulture), values(index), StringComparison.Ordinal)) Then Return
        target.BeginUpdate()
        Try
            target.Clear()
            For Each choice In choices
                ' Duplicates are skipped while adding, so the list ends up as the distinct choices
                ' in their first-seen order.
                If Not target.Contains(choice) Then target.Add(choice)
            Next
        Finally
            target.EndUpdate()
        End Try
    End Sub

    Friend Shared Function UnitChoices(row As DataRow) As List(Of String)
        Dim values As New List(Of String)
        ' The field's default unit is always reachable, so a once-customized
        ' unit can be returned to it; the field's current unit closes the list
        ' even when it no longer sits inside its declared choices.
        Dim defaultUnit = If(row.Table.Columns.Contains("DefaultUnitLabel"), Convert.ToString(row("DefaultUnitLabel"), Globalization.CultureInfo.CurrentCulture).Trim(), "")
        If defaultUnit.Length > 0 Then values.Add(defaultUnit)
        For Each choice In LabResultTemplates.ChoiceOptions(Convert.ToString(row("ConfigOptions"), Globalization.CultureInfo.CurrentCulture), False)
            If Not values.Contains(choice) Then values.Add(choice)
        Next
        Dim current = Convert.ToString(row("UnitLabel"), Globalization.CultureInfo.CurrentCulture).Trim()
        If current.Length > 0 AndAlso Not values.Contains(current) Then values.Add(current)
        Return values
    End Function

    Private Sub UnitPopup(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles RepoUnit.QueryPopUp
        Dim row = View.GetFocusedDataRow()
        ' Non-numeric rows get an empty list.
        Dim values = If(row IsNot Nothing AndAlso Convert.ToString(row("FieldKind"), Globalization.CultureInfo.InvariantCulture) = "Numeric", UnitChoices(row), New List(Of String))
        Dim editor = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If editor IsNot Nothing Then FillChoices(editor.Properties.Items, values)
        ' A numeric field with no default, no configured options and no current unit shows a
        ' warning, though a unit can still be typed.
        If row IsNot Nothing AndAlso values.Count = 0 AndAlso Convert.ToString(row("FieldKind"), Globalization.CultureInfo.InvariantCulture) = "Numeric" Then SetGuidance("لا توجد وحدة مجهزة لهذا الحقل. أضفها من إعداد قوالب المختبر أو اكتبها هنا.", "sample")
    End Sub

    Private Sub QualitativePopup(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles RepoQualitative.QueryPopUp
        Dim row = View.GetFocusedDataRow()
        ' Only qualitative rows get their configured options; any other row clears the dropdown.
        Dim values = If(row IsNot Nothing AndAlso Convert.ToString(row("FieldKind"), Globalization.CultureInfo.InvariantCulture) = "Qualitative", LabResultTemplates.ChoiceOptions(Convert.ToString(row("ConfigOptions"), Globalization.CultureInfo.CurrentCulture), False), New List(Of String))
        Dim editor = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If editor IsNot Nothing Then FillChoices(editor.Properties.Items, values)
    End Sub

    Private Sub ChoiceEditorShown(sender As Object, e As EventArgs) Handles View.ShownEditor
        Dim row = View.GetFocusedDataRow()
        If row Is Nothing Then Return
        Dim textEditor = TryCast(View.ActiveEditor, TextEdit)
        ' Mixed-text formatting is applied to the in-cell text editor of the result, unit and
        ' expected columns when it opens.
        If textEditor IsNot Nothing AndAlso (Equals(View.FocusedColumn, ColResult) OrElse Equals(View.FocusedColumn, ColUnit) OrElse Equals(View.FocusedColumn, ColExpected)) Then SilaLabChrome.ApplyMixedTextEditor(textEditor, CellText(row, View.FocusedColumn))
        Dim editor = TryCast(View.ActiveEditor, DevExpress.XtraEditors.ComboBoxEdit)
        If editor Is Nothing OrElse row Is Nothing Then Return
        Dim kind = Convert.ToString(row("FieldKind"), Globalization.CultureInfo.InvariantCulture)
        ' The choice lists are also refreshed when the editor opens, because QueryPopUp runs only
        ' when the dropdown is opened.
        If Equals(View.FocusedColumn, ColUnit) AndAlso kind = "Numeric" Then
            FillChoices(editor.Properties.Items, UnitChoices(row))
        ElseIf Equals(View.FocusedColumn, ColResult) AndAlso kind = "Qualitative" Then
            FillChoices(editor.Properties.Items, LabResultTemplates.ChoiceOptions(Convert.ToString(row("ConfigOptions"), Globalization.CultureInfo.CurrentCulture), False))
        End If
    End Sub

    Private Sub UnitShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles View.ShowingEditor
        ' Only numeric fields have an editable unit.
        If Equals(View.FocusedColumn, ColUnit) Then
            Dim row = View.GetFocusedDataRow()
            ' Cancelling keeps the editor closed for every non-numeric row.
            If row Is Nothing OrElse Convert.ToString(row("FieldKind"), Globalization.CultureInfo.InvariantCulture) <> "Numeric" Then e.Cancel = True
        End If
    End Sub

    Private Sub MarkDirty(sender As Object, e As EventArgs) Handles SpecimenSelector.EditValueChanged, TestDate.EditValueChanged, MethodEditor.EditValueChanged, NarrativeEditor.EditValueChanged, View.CellValueChanged
        ' Every user change to the selectors, the method, the narrative or any grid cell marks the
        ' editor dirty unless code is rebinding.
        If Not binding Then dirty = True
    End Sub

    Private Sub ReferenceInputsChanged(sender As Object, e As EventArgs) Handles TestDate.Leave, MethodEditor.Leave
        ' Runs when focus leaves the date or method editor rather than on each keystroke; locked
        ' views keep their stored ranges.
        If binding OrElse refreshingExpected OrElse Not View.OptionsBehavior.Editable Then Return
        Try
            RefreshExpected()
        Catch ex As Exception
            SetGuidance("تعذر تحديث المجال المرجعي: " & ex.Message, "error")
        End Try
    End Sub

    Private Sub UnitChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles View.CellValueChanged
        If binding OrElse refreshingExpected OrElse Not View.OptionsBehavior.Editable Then Return
        Dim row = View.GetDataRow(e.RowHandle)
        If row Is Nothing Then Return
        If Equals(e.Column, ColExpected) Then
            ' A hand-edited expected cell becomes an override, so later refreshes keep it and
            ' BuildDraft saves it with its unit.
            row("ReferenceIsOverride") = True
            Return
        End If
        If Not Equals(e.Column, ColUnit) Then Return
        Try
            ' A changed unit drops the override and reads the reference for the
            ' new unit.
            row("ReferenceIsOverride") = False
            RefreshExpected()
            Dim adapted = View.GetDataRow(e.RowHandle)
            ' When the new unit has no matching range, the expected cell stays empty and the user
            ' is warned.
            If adapted IsNot Nothing AndAlso Convert.ToString(adapted("ExpectedText"), Globalization.CultureInfo.CurrentCulture).Length = 0 Then SetGuidance("الوحدة المعدّلة بلا مجال مرجعي مطابق؛ لن يظهر مرجع الوحدة القديمة.", "sample")
        Catch ex As Exception
            SetGuidance("تعذر تحديث المجال المرجعي: " & ex.Message, "error")
        End Try
    End Sub

    Private Sub SaveClicked(sender As Object, e As EventArgs) Handles BtnSaveDraft.Click
        ' Both buttons save through Publish; the draft button only skips the approval and preview
        ' step.
        If BtnSaveDraft.Enabled Then SaveResult(False)
    End Sub

    Private Sub PublishClicked(sender As Object, e As EventArgs) Handles BtnPublish.Click
        If BtnPublish.Enabled Then SaveResult(True)
    End Sub

    Private Sub SaveResult(preview As Boolean)
        Try
            Dim draft = BuildDraft()
            ' A correction reason from the host replaces whatever BuildDraft left in the draft.
            If Not String.IsNullOrEmpty(requestCorrectionReason) Then draft.CorrectionReason = requestCorrectionReason
            ' The user may decline saving out-of-range values; nothing is stored in that case.
            If Not ConfirmOutOfRange(draft) Then Return
            Dim reportId = LabResultService.Publish(Context, draft, CurrentUser)
            ' Cleared before reloading so the saved state shows as clean; the reload recomputes
            ' dirty anyway.
            dirty = False
            WasChanged = True
            ' Reloads so the editor shows the saved version, its report id and its locked state.
            LoadEditor()
            If preview Then
                ' Previewing the saved version approves it; when the approved-report
                ' archive is on, this approved version is stored.
                LabResultService.ApproveServices(Context, New Guid() {Context.MedicalServiceID}, CurrentUser)
                Try
                    If LabResultPrinting.ArchiveApprovedRequest(Context, CurrentUser).Length > 0 Then
                        ' The request snapshot fixes the approved version.
                        Context = MedicalServiceExecutionService.LoadContext(Context.ConnectionString, Context.MedicalServiceID, CurrentUser)
                        LoadEditor()
                    End If
                Catch ex As Exception
                    ' An archive failure only writes a trace warning, and the preview still opens.
                    Trace.TraceWarning("Lab approved archive: " & ex.GetType().Name)
                End Try
                ' Uses the report id returned by Publish, not currentReportId.
                LabResultPrinting.Preview(Context.ConnectionString, reportId, CurrentUser, Me)
            End If
        Catch ex As Exception
            SetGuidance(ex.Message, "error")
            ' Both the status label and a detail dialog report the failure; the grid keeps the
            ' user's values for another attempt.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, NameOf(FrmLabResultEditor) & "." & NameOf(SaveResult), Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Function ConfirmOutOfRange(draft As LabResultDraft) As Boolean
        Dim flags As List(Of LabFlagPreview)
        Try
            flags = LabResultService.PreviewFlags({New LabResultRequestEntry With {.Context = Context, .Draft = draft}}, CurrentUser)
        Catch ex As Exception
            System.Diagnostics.Trace.TraceWarning("Lab out-of-range preview: " & ex.GetType().Name)
            ' If the flag preview itself fails, saving goes ahead without a confirmation.
            Return True
        End Try
        If flags.Count = 0 Then Return True
        ' No is the default button; any critical flag raises the icon from a question to a
        ' warning.
        Dim answer = XtraMessageBox.Show(Me, FrmLabRequestEditor.OutOfRangeMessage(flags, Function(id As Guid) String.Empty, "هل تريد حفظ النتيجة؟"), "قيم خارج المدى المرجعي", MessageBoxButtons.YesNo, If(flags.Any(Function(item) item.IsCritical), MessageBoxIcon.Warning, MessageBoxIcon.Question), MessageBoxDefaultButton.Button2)
        If answer = DialogResult.Yes Then Return True
        ' Declining focuses the first flagged field so the user can correct it.
        FocusField(flags(0).FieldKey)
        SetGuidance("لم تُحفظ النتيجة؛ راجع القيم الخارجة عن المدى ثم احفظ.", "sample")
        Return False
    End Function

    Public Sub FocusField(fieldKey As String)
        If table Is Nothing OrElse String.IsNullOrEmpty(fieldKey) Then Return
        ' Searches the grid's data row handles from 0 to DataRowCount - 1 by ordinal FieldKey
        ' match and stops at the first hit.
        For index = 0 To View.DataRowCount - 1
            Dim row = View.GetDataRow(index)
            If row IsNot Nothing AndAlso String.Equals(Convert.ToString(row("FieldKey"), Globalization.CultureInfo.InvariantCulture), fieldKey, StringComparison.Ordinal) Then
                View.FocusedRowHandle = index
                View.FocusedColumn = ColResult
                Grid.Focus()
                ' A locked grid only gets focus; the cell editor opens only when editing is
                ' allowed.
                If Not View.OptionsBehavior.Editable Then Exit For
                View.ShowEditor()
                Exit For
            End If
        Next
    End Sub

    Private Sub CorrectClicked(sender As Object, e As EventArgs) Handles BtnCorrect.Click
        ' Standalone correction path; it needs a published report and is refused in read-only
        ' mode.
        If currentReportId <= 0 OrElse ReadOnlyMode Then Return
        Try
            ' The service builds the correction draft with an empty reason, and the template is
            ' read again so the rows follow the current field set.
            Dim draft = LabResultService.CreateCorrection(Context, String.Empty, CurrentUser)
            binding = True
            template = LabResultService.ReadTemplateForEdit(Context, CurrentUser)
            BindTemplateRows(template, draft)
            SpecimenSelector.EditValue = draft.SpecimenID
            TestDate.EditValue = draft.TestDate
            MethodEditor.Text = draft.Method
            NarrativeEditor.Text = draft.NarrativeResult
            RefreshExpected()
            editingCorrection = True
            SetEditable(True)
            ' Publishing the correction also needs the Complete permission.
            BtnPublish.Enabled = MedicalServicePermissions.IsAllowed("Complete", CurrentUser, Context.EiadaNo)
            BtnCorrect.Enabled = False
            SetGuidance("عدّل القيم ثم احفظ النسخة المصححة؛ السابقة محفوظة دون تغيير.", "ready")
            ' Binding kept change handlers muted, so nothing is unsaved until the user types.
            dirty = False
        Catch ex As Exception
            SetGuidance(ex.Message, "error")
        Finally
            binding = False
        End Try
    End Sub

    Private Sub RevisionsClicked(sender As Object, e As EventArgs) Handles BtnRevisions.Click
        Try
            ' Each revision becomes one line: its number, the publish time read as UTC and shown
            ' in local time, the entering user's name or id, and the correction reason when
            ' present.
            Dim revisions = LabResultService.ReadRevisions(Context, CurrentUser).AsEnumerable().Select(Function(row) "مراجعة " & Convert.ToString(row("RevisionNo"), Globalization.CultureInfo.CurrentCulture) & " | " & Date.SpecifyKind(Convert.ToDateTime(row("PublishedAt"), Globalization.CultureInfo.CurrentCulture), DateTimeKind.Utc).ToLocalTime().ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.CurrentCulture) & " | " & If(String.IsNullOrWhiteSpace(Convert.ToString(row("EnteredByName"), Globalization.CultureInfo.CurrentCulture)), Convert.ToString(row("EnteredBy"), Globalization.CultureInfo.CurrentCulture), Convert.ToString(row("EnteredByName"), Globalization.CultureInfo.CurrentCulture)) & If(row.IsNull("CorrectionReason"), "", " | " & Convert.ToString(row("CorrectionReason"), Globalization.CultureInfo.CurrentCulture)))
            XtraMessageBox.Show(Me, String.Join(Environment.NewLine, revisions), "مراجعات النتيجة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            SetGuidance(ex.Message, "error")
        End Try
    End Sub

    Private Sub PreviewClicked(sender As Object, e As EventArgs) Handles BtnPreview.Click
        ' Previews only an existing report; errors go to the status label.
        If currentReportId > 0 Then
            Try
                LabResultPrinting.Preview(Context.ConnectionString, currentReportId, CurrentUser, Me)
            Catch ex As Exception
                SetGuidance(ex.Message, "error")
            End Try
        End If
    End Sub

    Private Sub EditorClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Unsaved changes ask for confirmation, and any answer other than Yes cancels the close.
        If dirty AndAlso XtraMessageBox.Show(Me, "توجد تغييرات غير محفوظة. تجاهلها وإغلاق الشاشة؟", "نتيجة المختبر", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then e.Cancel = True
    End Sub

End Class
