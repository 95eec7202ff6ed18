' Runs a payroll-run form: the user picks a year, month, date range and payroll group, builds a
' draft through SilaPayrollService, edits final net salaries, then saves, approves and posts the
' run, or browses saved runs. All screens share one lines grid, and CurrentView records which one
' is bound (draft, run list or saved-run lines). The fields _currentRunId, _currentLines,
' _currentComponents, _currentSourceMode and _hasUnsavedDraftChanges hold what is shown, and each
' path that changes the view resets them. BuildDraft, ShowRuns and ShowRunLines each reset that
' state and then call BindLinesGrid, which rebinds the grid, sets CurrentView and configures the
' columns. Saving and approving reload the saved run through ShowRunLines, so the form always ends
' on the lines view of the stored run.
Imports DevExpress.XtraEditors

Partial Public Class FrmPayrollRun
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Keeps the classification editor hidden while the run list is shown: if anything makes it
    ''' visible in that view, it is switched off again. The second VisibleChanged event that this
    ''' raises finds it hidden and does nothing, so the handler does not loop.
    ''' </summary>
    Private Sub ClassificationVisibleGuard(sender As Object, e As EventArgs) Handles ClassificationEditor.VisibleChanged
        If CurrentView = ViewRuns AndAlso ClassificationEditor.Visible Then ClassificationEditor.Visible = False
    End Sub

    Private Sub ClassificationLevelEdited(sender As Object, e As EventArgs) Handles ClassificationEditor.LevelEdited
        ' Only a draft that has not been saved yet (run id 0) is marked dirty here. Level edits
        ' made while a saved run is loaded do not set the unsaved flag.
        If _currentRunId <> 0 Then Exit Sub

        _hasUnsavedDraftChanges = True
        ApplyButtonState()
    End Sub

    ''' <summary>
    ''' Centers the text of every editor, label and button under root, both horizontally and
    ''' vertically, except the title label, which keeps its own alignment. A null root is ignored.
    ''' </summary>
    Private Sub ApplyScreenMiddleCenter(root As Control)
        If root Is Nothing Then Exit Sub

        For Each ctl As Control In root.Controls
            Dim edt = TryCast(ctl, DevExpress.XtraEditors.BaseEdit)
            If edt IsNot Nothing Then
                edt.Properties.Appearance.Options.UseTextOptions = True
                edt.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                edt.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            End If

            Dim lbl = TryCast(ctl, DevExpress.XtraEditors.LabelControl)
            If lbl IsNot Nothing AndAlso lbl IsNot LblTitel Then
                lbl.Appearance.Options.UseTextOptions = True
                lbl.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                lbl.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            End If

            Dim btn = TryCast(ctl, DevExpress.XtraEditors.SimpleButton)
            If btn IsNot Nothing Then
                btn.Appearance.Options.UseTextOptions = True
                btn.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                btn.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            End If

            ' Recursion reaches controls nested in panels and group boxes at any depth.
            If ctl.HasChildren Then ApplyScreenMiddleCenter(ctl)
        Next
    End Sub

    ''' <summary>
    ''' The license check runs first, and a failure shows a warning and closes the form. After that,
    ''' a user value of zero skips the permission checks. A missing user row returns False without a
    ''' message and without closing the form. A user table without the permission column allows
    ''' access.
    ''' </summary>
    Private Function CheckPayrollFormAccess() As Boolean
        If Not GlobalVariables.FormAccess(PayrollLicenseName, False) Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Return False
        End If
        If TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing) = 0 Then Return True
        If TelvaBexModule.UserDr Is Nothing OrElse TelvaBexModule.UserDr.Table Is Nothing Then Return False
        If Not TelvaBexModule.UserDr.Table.Columns.Contains(PermissionName) Then Return True

        ' The permission column is converted to a decimal, and any nonzero value counts as
        ' granted. That flag goes to the evaluator together with the action key, and the evaluator
        ' makes the final decision.
        If SilaPermissionEvaluator.CanExecute("payroll.run.access", TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr(PermissionName), Nothing) <> 0) Then Return True

        XtraMessageBox.Show("عذراً... ليس لديك الصلاحيات اللازمة", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Me.Close()
        Return False
    End Function

    Private Sub FillMonthList()
        PayrollMonth.Properties.Items.Clear()
        PayrollMonth.Properties.Items.AddRange(FendaTraedAssetUiSupport.FixedAssetMonthItems())
    End Sub

    ''' <summary>
    ''' Rebuilds the group combo with the all-groups entry first, then each trimmed, non-blank,
    ''' distinct group name from the service table. A group passed in, or the current one, is added
    ''' even if the table lacks it, so a saved run's group still shows. For example, with no
    ''' argument and "A" selected, the list is refilled and "A" is selected again.
    ''' </summary>
    Private Sub FillPayrollGroupList(Optional selectedGroup As String = "")
        selectedGroup = If(selectedGroup, "").Trim
        If selectedGroup = "" AndAlso PayrollGroup IsNot Nothing Then
            ' Read before the items are cleared, so that the user's current choice survives the
            ' rebuild.
            selectedGroup = SelectedPayrollGroup()
        End If

        PayrollGroup.Properties.Items.Clear()
        PayrollGroup.Properties.Items.Add(PayrollAllGroupsText)

        Dim dt = SilaPayrollService.PayrollGroupsTable()
        If dt IsNot Nothing Then
            For Each row As DataRow In dt.Rows
                Dim groupName = Convert.ToString(row("PayrollGroup")).Trim
                If groupName <> "" AndAlso Not PayrollGroup.Properties.Items.Contains(groupName) Then
                    PayrollGroup.Properties.Items.Add(groupName)
                End If
            Next
        End If

        If selectedGroup <> "" AndAlso Not PayrollGroup.Properties.Items.Contains(selectedGroup) Then
            PayrollGroup.Properties.Items.Add(selectedGroup)
        End If
        PayrollGroup.Text = If(selectedGroup = "", PayrollAllGroupsText, selectedGroup)
    End Sub

    ''' <summary>
    ''' Returns an empty string both for a blank combo and for the all-groups entry, so callers
    ''' always receive one value that means no specific group.
    ''' </summary>
    Private Function SelectedPayrollGroup() As String
        Dim groupName = If(PayrollGroup Is Nothing, "", PayrollGroup.Text).Trim
        If groupName = "" OrElse groupName = PayrollAllGroupsText Then Return ""
        Return groupName
    End Function

    ''' <summary>
    ''' The year editor holds a date, and only its Year part is used. A missing value or one that
    ''' cannot be converted gives 0, which the period helpers treat as not chosen.
    ''' </summary>
    Private Function SelectedYear() As Integer
        If PayrollYear.EditValue Is Nothing OrElse IsDBNull(PayrollYear.EditValue) Then Return 0
        Try
            Return CDate(PayrollYear.EditValue).Year
        Catch
            Return 0
        End Try
    End Function

    Private Function SelectedMonth() As Integer
        Return FendaTraedAssetUiSupport.ComboIntValue(PayrollMonth)
    End Function

    ''' <summary>
    ''' The fallback is the first day of the chosen month, or today if the year or month is not
    ''' valid. The date is then read from PeriodFrom through DateValue, with that fallback supplied.
    ''' </summary>
    Private Function SelectedPeriodStart() As Date
        Dim year = SelectedYear()
        Dim month = SelectedMonth()
        Dim fallback As Date = If(year > 0 AndAlso month >= 1 AndAlso month <= 12, New Date(year, month, 1), Date.Today)
        Return FendaTraedAssetUiSupport.DateValue(PeriodFrom, fallback)
    End Function

    Private Function SelectedPeriodEnd() As Date
        Dim year = SelectedYear()
        Dim month = SelectedMonth()
        ' Date.DaysInMonth gives the true last day, so the end fallback for February is day 29 in
        ' a leap year and day 28 otherwise.
        Dim fallback As Date = If(year > 0 AndAlso month >= 1 AndAlso month <= 12, New Date(year, month, Date.DaysInMonth(year, month)), Date.Today)
        Return FendaTraedAssetUiSupport.DateValue(PeriodTo, fallback)
    End Function

    Private Sub PayrollMonth_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PayrollMonth.SelectedIndexChanged
        ApplyMonthPeriod()
    End Sub

    Private Sub PayrollYear_EditValueChanged(sender As Object, e As EventArgs) Handles PayrollYear.EditValueChanged
        ApplyMonthPeriod()
    End Sub

    ''' <summary>
    ''' Overwrites both period editors with the whole calendar month each time the year or month
    ''' changes, which replaces any manual range. An incomplete selection leaves them untouched.
    ''' </summary>
    Private Sub ApplyMonthPeriod()
        Dim year = SelectedYear()
        Dim month = SelectedMonth()
        If year = 0 OrElse month < 1 OrElse month > 12 Then Exit Sub

        PeriodFrom.EditValue = New Date(year, month, 1)
        PeriodTo.EditValue = New Date(year, month, Date.DaysInMonth(year, month))
    End Sub

    Private Sub BtnPreview_Click(sender As Object, e As EventArgs) Handles BtnPreview.Click
        BuildDraft()
    End Sub

    ''' <summary>
    ''' The first attempt passes True as the third argument. If it fails and the result says a
    ''' Sila-only build is possible, the user is asked, and Yes retries with the two flags flipped.
    ''' No returns False without a further message. Any other failure shows the error details and
    ''' also returns False.
    ''' </summary>
    Private Function BuildDraft() As Boolean
        Dim periodStart = SelectedPeriodStart()
        Dim periodEnd = SelectedPeriodEnd()
        Dim groupName = SelectedPayrollGroup()
        ' The current run id goes to the service before it is reset below, so the service can take
        ' the loaded run into account.
        Dim result = SilaPayrollService.BuildDraft(periodStart, periodEnd, True, groupName, _currentRunId, False)
        If Not result.Success AndAlso result.CanBuildFromSilaOnly Then
            If XtraMessageBox.Show(result.ErrorMessage & Environment.NewLine & Environment.NewLine & "تعذر استخدام البصمة، هل تريد إنشاء الكشف من رواتب سيلا فقط؟", "كشف المرتبات", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                result = SilaPayrollService.BuildDraft(periodStart, periodEnd, False, groupName, _currentRunId, True)
            Else
                Return False
            End If
        End If
        If Not result.Success Then
            FrmVelratoErrorDetails.ShowResultFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", result.ErrorMessage, "FrmPayrollRun.BuildDraft", Me, MessageBoxIcon.Warning)
            Return False
        End If

        ' A fresh draft is detached from any saved run. Run id 0 makes SaveCurrentDraft store it
        ' as a new run and lets ClassificationLevelEdited mark edits as unsaved.
        _currentRunId = 0
        _currentLines = result.Lines
        _currentComponents = result.Components
        _currentSourceMode = result.SourceMode
        _currentImportSummary = result.ImportSummary
        _hasUnsavedDraftChanges = False
        _currentRunStatus = ""
        BindLinesGrid(ViewDraft, _currentLines)
        LoadClassificationForView()
        BindFocusedComponents()
        Return True
    End Function

    Private Sub BtnSaveDraft_Click(sender As Object, e As EventArgs) Handles BtnSaveDraft.Click
        SaveCurrentDraft()
    End Sub

    ''' <summary>
    ''' If no lines are loaded, a draft is built first, and a failed build aborts the save. On
    ''' success the id returned by the service replaces the run id, and ShowRunLines reloads the
    ''' stored run, which switches the grid to the lines view.
    ''' </summary>
    Private Function SaveCurrentDraft() As Boolean
        If _currentLines Is Nothing OrElse _currentLines.Rows.Count = 0 Then
            If Not BuildDraft() Then Return False
        End If

        ' Commits a cell edit still open in the grid (the editable FinalNetSalary) into the
        ' DataTable, so the value being typed is included in the save.
        GridViewLines.CloseEditor()
        GridViewLines.UpdateCurrentRow()

        Dim componentsToSave = ComponentsWithManualAdjustments()
        ' An explicit source mode wins. Without one, the lines decide: lines that contain BioTime
        ' rows are saved as "BioTime", all others as "Sila".
        Dim savedSourceMode = If(String.IsNullOrWhiteSpace(_currentSourceMode), If(HasBioTimeRows(_currentLines), "BioTime", "Sila"), _currentSourceMode)
        Dim status = SaveStatus.BeginOperation()
        Dim classificationLevel As Integer
        If Not SilaDocumentClassification.LabelEnabled() Then
            ' -1 tells the service that classification labels are switched off.
            classificationLevel = -1
        Else
            ' CByte raises an OverflowException for levels outside 0 to 255, before the value is
            ' widened back to Integer.
            classificationLevel = CByte(ClassificationEditor.Level)
        End If
        Dim result = SilaPayrollService.SaveDraft(_currentRunId, SelectedPeriodStart(), SelectedPeriodEnd(), savedSourceMode, RunNote.Text, _currentLines, componentsToSave, SelectedPayrollGroup(), classificationLevel)
        If Not result.Success Then
            FrmVelratoErrorDetails.ShowResultFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", result.ErrorMessage, "FrmPayrollRun.SaveCurrentDraft", Me, MessageBoxIcon.Warning)
            Return False
        End If

        _currentRunId = result.PayrollRunID
        _hasUnsavedDraftChanges = False
        SaveStatus.ReportSaved(status, "تم الحفظ")
        XtraMessageBox.Show("تم حفظ مسودة كشف المرتبات رقم: " & _currentRunId, "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ShowRunLines(_currentRunId)
        Return True
    End Function

    Private Sub BtnApprove_Click(sender As Object, e As EventArgs) Handles BtnApprove.Click
        ' Saves first when the draft view is shown or there are unsaved edits. A failed save stops
        ' the approval. A saved run that has not been changed is approved as it stands.
        If CurrentView <> ViewDraft AndAlso Not _hasUnsavedDraftChanges Then
            ' No changes to save; approve the selected saved run directly.
        ElseIf Not SaveCurrentDraft() Then
            Exit Sub
        End If

        ' After a save, ShowRunLines has already loaded the stored run, so the run is then
        ' selected from that view.
        Dim runId = SelectedPayrollRunID()
        If runId = 0 Then
            XtraMessageBox.Show("الرجاء اختيار كشف مرتبات محفوظ أولاً.", "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim status = SaveStatus.BeginOperation()
        Dim err = SilaPayrollService.ApproveRun(runId)
        ' The service reports failure as a non-empty message, and an empty or blank string means
        ' success.
        If err.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", err, "FrmPayrollRun.BtnApprove_Click", Me, MessageBoxIcon.Warning)
            Exit Sub
        End If

        SaveStatus.ReportSaved(status, "تم الاعتماد")
        XtraMessageBox.Show("تم اعتماد كشف المرتبات.", "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ShowRunLines(runId)
    End Sub

    ''' <summary>
    ''' Posting needs a selected run and a Yes on the confirmation. It then needs a document id from
    ''' the picker before PostRun is called, and on success the result's entry and document numbers
    ''' are shown.
    ''' </summary>
    Private Sub BtnPost_Click(sender As Object, e As EventArgs) Handles BtnPost.Click
        Dim runId = SelectedPayrollRunID()
        If runId = 0 Then
            XtraMessageBox.Show("الرجاء اختيار كشف مرتبات معتمد أولاً.", "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If XtraMessageBox.Show("هل تريد إنشاء قيد المرتبات لهذا الكشف؟", "كشف المرتبات", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub

        Dim selectedDocumentID = PickQaidSheetIDForManualPost()
        ' A negative id means the pick was cancelled. Zero and positive ids go on to PostRun.
        If selectedDocumentID < 0 Then Exit Sub

        Dim status = SaveStatus.BeginOperation()
        Dim result = SilaPayrollService.PostRun(runId, selectedDocumentID)
        If Not result.Success Then
            FrmVelratoErrorDetails.ShowResultFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", result.ErrorMessage, "FrmPayrollRun.BtnPost_Click", Me, MessageBoxIcon.Warning)
            Exit Sub
        End If

        SaveStatus.ReportSaved(status, "تم إنشاء قيد المرتبات")
        XtraMessageBox.Show("تم إنشاء قيد المرتبات رقم: " & result.QaidID & " / دفتر: " & result.QaidDocumentType & " / تسلسل: " & result.QaidDocumentID, "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ShowRunLines(runId)
    End Sub

    Private Sub BtnOpenQaid_Click(sender As Object, e As EventArgs) Handles BtnOpenQaid.Click
        OpenFocusedQaid()
    End Sub

    Private Sub BtnDeleteRun_Click(sender As Object, e As EventArgs) Handles BtnDeleteRun.Click
        DeleteSelectedRun()
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        FendaTraedAssetUiSupport.PrintGrid(GridControlLines, Me.Text)
    End Sub

    Private Sub BtnRuns_Click(sender As Object, e As EventArgs) Handles BtnRuns.Click
        ShowRuns()
    End Sub

    Private Sub BtnLines_Click(sender As Object, e As EventArgs) Handles BtnLines.Click
        Dim runId = SelectedPayrollRunID()
        If runId = 0 Then
            XtraMessageBox.Show("الرجاء اختيار كشف مرتبات من السجل أولاً.", "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ShowRunLines(runId)
    End Sub

    Private Sub BtnBioTimeCheck_Click(sender As Object, e As EventArgs) Handles BtnBioTimeCheck.Click
        XtraMessageBox.Show(SilaPayrollService.BioTimeDiagnosticText(SelectedPeriodStart(), SelectedPeriodEnd()), "فحص البصمة", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub BtnComponentTypes_Click(sender As Object, e As EventArgs) Handles BtnComponentTypes.Click
        Dim frm As New FrmPayrollComponentType
        frm.ShowDialog()
    End Sub

    Private Sub BtnEmployeeComponents_Click(sender As Object, e As EventArgs) Handles BtnEmployeeComponents.Click
        Dim frm As New FrmPayrollEmployeeComponent
        frm.ShowDialog()
    End Sub

    Private Sub BtnQuickEarning_Click(sender As Object, e As EventArgs) Handles BtnQuickEarning.Click
        ' An empty kind string adds an earning.
        AddQuickComponent("")
    End Sub

    Private Sub BtnQuickDeduction_Click(sender As Object, e As EventArgs) Handles BtnQuickDeduction.Click
        ' "Deduction" is the kind string used for deductions.
        AddQuickComponent("Deduction")
    End Sub

    Private Sub BtnDeleteComponent_Click(sender As Object, e As EventArgs) Handles BtnDeleteComponent.Click
        DeleteFocusedComponent()
    End Sub

    ''' <summary>
    ''' Clears all run and draft state, sets the default "Sila" source and binds the run list. The
    ''' components grid is emptied because the run list has no per-line components.
    ''' </summary>
    Private Sub ShowRuns()
        _currentRunId = 0
        _currentLines = Nothing
        _currentComponents = Nothing
        _currentSourceMode = "Sila"
        _currentImportSummary = ""
        _hasUnsavedDraftChanges = False
        _currentRunStatus = ""
        BindLinesGrid(ViewRuns, SilaPayrollService.PayrollRunsTable())
        LoadClassificationForView()
        ClearComponentsGridState()
        SaveStatus.ReportNew()
    End Sub

    ''' <summary>
    ''' Run id 0 is ignored. Otherwise lines, components and the header row are loaded for that id.
    ''' A missing header row falls back to the "Sila" source and an empty status.
    ''' </summary>
    Private Sub ShowRunLines(runId As Long)
        If runId = 0 Then Exit Sub
        _currentRunId = runId
        _currentLines = SilaPayrollService.PayrollRunLinesTable(runId)
        _currentComponents = SilaPayrollService.PayrollRunComponentsTable(runId)
        Dim row = SilaPayrollService.PayrollRunRow(runId)
        _currentSourceMode = If(row Is Nothing, "Sila", Convert.ToString(row("SourceMode")))
        ' The group list is refilled with the saved group only when the header has that column.
        ' Otherwise the current combo stays as it is.
        If row IsNot Nothing AndAlso row.Table.Columns.Contains("PayrollGroup") Then
            FillPayrollGroupList(Convert.ToString(row("PayrollGroup")))
        End If
        ' Runs after the group refill, and it sets the year and month editors, which fire their
        ' change handlers.
        ShowRunPeriod(row)
        _currentImportSummary = ""
        _hasUnsavedDraftChanges = False
        _currentRunStatus = If(row Is Nothing, "", Convert.ToString(row("RunStatus")))
        BindLinesGrid(ViewLines, _currentLines)
        LoadClassificationForView()
        BindFocusedComponents()
        SaveStatus.ReportLoaded()
    End Sub

    Private Sub ShowRunPeriod(runRow As DataRow)
        ' Changes nothing unless both period columns exist and hold non-null values.
        If runRow Is Nothing OrElse Not runRow.Table.Columns.Contains("PeriodStart") OrElse Not runRow.Table.Columns.Contains("PeriodEnd") OrElse IsDBNull(runRow("PeriodStart")) OrElse IsDBNull(runRow("PeriodEnd")) Then Exit Sub

        Dim periodStart = CDate(runRow("PeriodStart")).Date
        Dim periodEnd = CDate(runRow("PeriodEnd")).Date
        ' The year editor stores 1 January of the run's year, because only the Year part is read
        ' back.
        PayrollYear.EditValue = New Date(periodStart.Year, 1, 1)
        ' The month is matched as an invariant-culture string, for example "3" for March.
        FendaTraedAssetUiSupport.SetComboValue(PayrollMonth, periodStart.Month.ToString(Globalization.CultureInfo.InvariantCulture))
        ' Set after year and month, whose handlers have just filled in the whole month, so a saved
        ' partial-month range is restored exactly.
        PeriodFrom.EditValue = periodStart
        PeriodTo.EditValue = periodEnd
    End Sub

    ''' <summary>
    ''' _bindingGrid stays True while the grid is torn down and rebound, and Finally clears it even
    ''' if binding throws. Old filters and columns are cleared before the new table is bound, so
    ''' they do not carry over. The summary and button state update only after the flag is cleared.
    ''' </summary>
    Private Sub BindLinesGrid(viewKey As String, data As DataTable)
        _bindingGrid = True
        Try
            ClearLinesGridState()
            FendaTraedAssetUiSupport.BindGrid(GridControlLines, GridViewLines, data)
            CurrentView = viewKey
            GroupControlLines.Text = ViewTitle(viewKey)
            ConfigureLineColumns(viewKey)
        Finally
            _bindingGrid = False
        End Try
        UpdateSummary()
        ApplyButtonState()
    End Sub

    Private Sub ClearLinesGridState()
        If GridViewLines IsNot Nothing Then
            ' Errors here are ignored, so reset problems do not stop the rebind. A failure does
            ' skip the remaining clearing steps.
            Try
                GridViewLines.ActiveFilterString = ""
                GridViewLines.ClearColumnsFilter()
                GridViewLines.FindFilterText = ""
                GridControlLines.DataSource = Nothing
                GridViewLines.Columns.Clear()
            Catch
            End Try
        End If
    End Sub

    Private Sub ClearComponentsGridState()
        If GridViewComponents IsNot Nothing Then
            Try
                GridViewComponents.ActiveFilterString = ""
                GridViewComponents.ClearColumnsFilter()
                GridViewComponents.FindFilterText = ""
                GridControlComponents.DataSource = Nothing
                GridViewComponents.Columns.Clear()
                SetComponentGroupTitle("")
            Catch
            End Try
        End If
    End Sub

    Private Function ViewTitle(viewKey As String) As String
        Select Case viewKey
            Case ViewDraft : Return "مسودة كشف المرتبات قبل الحفظ"
            Case ViewRuns : Return "سجل كشوف المرتبات"
            ' Shows the current run id, so ShowRunLines sets _currentRunId before it binds the
            ' grid.
            Case ViewLines : Return "سطور كشف المرتبات رقم " & _currentRunId
            Case Else : Return "كشف المرتبات"
        End Select
    End Function

    ''' <summary>
    ''' The view is editable only for drafts. Every column is first locked, read-only and
    ''' unfocusable, and then, in the draft view only, FinalNetSalary is reopened. Technical columns
    ''' are always hidden. In the run list every other column is shown, and in the other views only
    ''' the listed fields are shown.
    ''' </summary>
    Private Sub ConfigureLineColumns(viewKey As String)
        GridViewLines.OptionsBehavior.Editable = viewKey = ViewDraft
        GridViewLines.OptionsView.ColumnAutoWidth = True
        GridViewLines.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.False
        Dim visibleFields = LineVisibleFieldNames(viewKey)

        For Each col As DevExpress.XtraGrid.Columns.GridColumn In GridViewLines.Columns
            col.OptionsColumn.AllowEdit = False
            col.OptionsColumn.ReadOnly = True
            col.OptionsColumn.AllowFocus = False
            col.Caption = PayrollColumnCaption(col.FieldName)
            ApplyColumnCenterNoWrap(col)
            ' Numeric payroll columns are also center-aligned and get a per-field numeric format.
            If IsPayrollNumericColumn(col.FieldName) Then
                col.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                col.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                col.DisplayFormat.FormatString = NumericFormatString(col.FieldName)
            End If

            If IsTechnicalColumn(col.FieldName) OrElse ShouldHideLineColumn(visibleFields, col.FieldName) Then
                col.Visible = False
                col.OptionsColumn.ShowInCustomizationForm = False
            Else
                col.Visible = True
                col.OptionsColumn.ShowInCustomizationForm = True
            End If
        Next

        SetColumnWidth("EmployeeName", 140)
        SetColumnWidth("PayrollGroup", PayrollTextColumnMinWidth)
        SetColumnWidth("ReviewMessage", 180)
        SetColumnWidth("FinalNetSalary", 85)
        SetColumnWidth("ActualWorkedMinutes", 80)

        ' Runs after the visibility pass and sets Visible to True on each listed column that it
        ' finds.
        ConfigureLineColumnOrder(viewKey)
        If viewKey = ViewDraft Then
            MakeEditable("FinalNetSalary")
        End If

        ApplyGridScreenFit(GridViewLines, False)
    End Sub

    ''' <summary>
    ''' Nothing means no whitelist, so the run list shows every non-technical column. Otherwise the
    ''' fixed field names are matched without regard to case.
    ''' </summary>
    Private Function LineVisibleFieldNames(viewKey As String) As HashSet(Of String)
        If viewKey = ViewRuns Then Return Nothing

        Return New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "EmployeeName",
            "PayrollGroup",
            "EmpBioID",
            "SalaryCalcMode",
            "BaseSalary",
            "ActualWorkedMinutes",
            "HourlySalaryRate",
            "AttendanceNetSalary",
            "ManualIncrease",
            "ManualDeduction",
            "FinalNetSalary",
            "ReviewStatus",
            "ReviewMessage"
        }
    End Function

    Private Function ShouldHideLineColumn(visibleFields As HashSet(Of String), fieldName As String) As Boolean
        ' A null field name is checked as an empty string. A null set never hides a column.
        Return visibleFields IsNot Nothing AndAlso Not visibleFields.Contains(If(fieldName, String.Empty))
    End Function

    Private Sub ConfigureLineColumnOrder(viewKey As String)
        If viewKey = ViewRuns Then Exit Sub

        SetColumnVisibleIndex("EmployeeName", 0, 140)
        SetColumnVisibleIndex("PayrollGroup", 1, PayrollTextColumnMinWidth)
        SetColumnVisibleIndex("EmpBioID", 2, 75)
        SetColumnVisibleIndex("SalaryCalcMode", 3, 85)
        SetColumnVisibleIndex("BaseSalary", 4, 85)
        SetColumnVisibleIndex("ActualWorkedMinutes", 5, 80)
        SetColumnVisibleIndex("HourlySalaryRate", 6, 75)
        SetColumnVisibleIndex("AttendanceNetSalary", 7, 95)
        SetColumnVisibleIndex("ManualIncrease", 8, 80)
        SetColumnVisibleIndex("ManualDeduction", 9, PayrollTextColumnMinWidth)
        SetColumnVisibleIndex("FinalNetSalary", 10, 85)
        SetColumnVisibleIndex("ReviewStatus", 11, PayrollNumericColumnMinWidth)
        SetColumnVisibleIndex("ReviewMessage", 12, 180)
    End Sub

    ''' <summary>
    ''' A field missing from the bound table is skipped, so tables with fewer columns still
    ''' configure.
    ''' </summary>
    Private Sub SetColumnVisibleIndex(fieldName As String, visibleIndex As Integer, width As Integer)
        Dim col = GridViewLines.Columns.ColumnByFieldName(fieldName)
        If col Is Nothing Then Exit Sub

        col.Visible = True
        col.VisibleIndex = visibleIndex
        ' The requested width is raised to the column's minimum when it is smaller; for example,
        ' 75 requested with a minimum of 90 gives 90.
        col.Width = Math.Max(width, PayrollColumnMinWidth(col))
    End Sub

    ''' <summary>
    ''' Only unlocks the column itself. Editing also needs the view-level Editable flag, which
    ''' ConfigureLineColumns sets only for drafts.
    ''' </summary>
    Private Sub MakeEditable(fieldName As String)
        Dim col = GridViewLines.Columns.ColumnByFieldName(fieldName)
        If col Is Nothing Then Exit Sub

        col.OptionsColumn.AllowEdit = True
        col.OptionsColumn.ReadOnly = False
        col.OptionsColumn.AllowFocus = True
        col.Visible = True
    End Sub

    Private Sub SetColumnWidth(fieldName As String, width As Integer)
        Dim col = GridViewLines.Columns.ColumnByFieldName(fieldName)
        If col Is Nothing Then Exit Sub

        ' Same minimum-width rule as SetColumnVisibleIndex, but without changing visibility or
        ' position.
        col.Width = Math.Max(width, PayrollColumnMinWidth(col))
    End Sub

End Class
