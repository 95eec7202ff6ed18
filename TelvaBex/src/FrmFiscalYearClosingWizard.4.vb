' Shows the results of the fiscal-year closing check in this wizard and decides when the user may
' run the close. Work starts from the Shown handler: it loads a default period, then calls
' RequestAnalysis. Analysis output arrives through ApplyAnalysis or ShowAnalysisFailure, and
' closing or resume results arrive through ShowClosingResult. The flags _updating and
' _changingChoice stop editor and radio handlers from requesting a new analysis when the code
' itself fills a control. The flags _executing, _analyzing and _completedSuccessfully, together
' with _analysis, feed UpdateExecuteEnabled, which is the single place that gates the execute
' button.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraSplashScreen
Imports PrivaFen
Imports ZaldaTor.Core

Partial Public Class FrmFiscalYearClosingWizard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Stores the result and clears _analyzing before anything else, so that UpdateSummary and
    ''' UpdateExecuteEnabled further down see a finished analysis rather than the busy state. The
    ''' serial is stored with the result.
    ''' </summary>
    Private Sub ApplyAnalysis(result As VelratoFiscalYearClosingAnalysisResult, serial As Integer)
        _analysis = result
        _analyzedSerial = serial
        _analyzing = False

        ' While _updating is set, the date, archive-name and opening-choice handlers return early.
        ' Without it, each value filled here would call RequestAnalysis(False) and queue another
        ' analysis. Finally clears the flag even if a setter throws.
        _updating = True
        Try
            GridSteps.DataSource = result.Steps
            SetDateValue(ClosedFromDate, result.PeriodFromDate)
            SetDateValue(ClosedToDate, result.PeriodToDate)
            SetDateValue(NewPeriodFromDate, result.NewPeriodFromDate)
            SetDateValue(NewPeriodToDate, result.NewPeriodToDate)
            AutoFill(ArchiveDatabaseName, _autoArchiveName, result.SuggestedArchiveDatabaseName)
            ' DateTime.MinValue means "no date" throughout this code. The archive company name is
            ' derived only when an archive database name is present and the period end is set. For
            ' example, name "X" with PeriodToDate in 2024 gives "X - 2024".
            If ArchiveDatabaseName.Text.Trim() <> "" AndAlso result.PeriodToDate > DateTime.MinValue Then _
                AutoFill(ArchiveCompanyName, _autoArchiveCompany,
                         ArchiveDatabaseName.Text.Trim() & " - " & result.PeriodToDate.Year.ToString())
            ' Prefers the period name picked by LoadAutoPeriodAsync. If no name was picked, it
            ' falls back to a generic fiscal-year label followed by the period-end year.
            If result.PeriodToDate > DateTime.MinValue Then _
                AutoFill(OldPeriodName, _autoOldName, If(_autoPeriodName <> "", _autoPeriodName, "السنة المالية " & result.PeriodToDate.Year.ToString()))
            If result.NewPeriodFromDate > DateTime.MinValue Then _
                AutoFill(NewPeriodName, _autoNewName, "السنة المالية " & result.NewPeriodFromDate.Year.ToString())
        Finally
            _updating = False
        End Try

        PeriodExplanation.Text =
            "يُقفل من " & result.PeriodFromDate.ToString("yyyy-MM-dd") & " حتى " & result.PeriodToDate.ToString("yyyy-MM-dd") &
            "، وتبدأ السنة الجديدة في " & result.NewPeriodFromDate.ToString("yyyy-MM-dd") & " بأرصدتها ومخزونها." &
            " لا تبدأ السنة الجديدة قبل آخر مستند في الشركة."
        UpdateSummary()

        ' Status priority is permission first, then hard blockers, then warnings. A user without
        ' permission sees the permission message even when blockers exist. Hard blockers also open
        ' the details panel so the failing row is visible.
        If Not HasExecutePermission(CurrentMode()) Then
            SetStatus("لا تملك صلاحية تنفيذ " & CurrentModeText() & ".", Color.Maroon)
        ElseIf result.HasHardBlockers Then
            SetStatus("لا يمكن التنفيذ الآن: عالج البند الأحمر الظاهر في «تفاصيل الفحص» ثم اضغط «إعادة الفحص».", Color.Maroon)
            SetDetailsVisible(True)
        Else
            SetStatus(If(result.HasAccountingWarnings,
                         "جاهز للتنفيذ. الملاحظات لا تمنع، وتظهر في سؤال واحد قبل التنفيذ.",
                         "جاهز للتنفيذ. كل البنود سليمة."),
                      If(result.HasAccountingWarnings, Color.DarkOrange, Color.DarkGreen))
        End If
        UpdateExecuteEnabled()
    End Sub

    ''' <summary>
    ''' Clears _analysis, so UpdateExecuteEnabled disables execution and CountSteps returns zeros.
    ''' The failure row is built on the schema from CreateStepsTable, so the grid and
    ''' ViewSteps_RowStyle handle it like any other step.
    ''' </summary>
    Private Sub ShowAnalysisFailure(ex As Exception)
        _analysis = Nothing
        _analyzing = False

        Dim failure As DataTable = VelratoFiscalYearClosingAnalysisResult.CreateStepsTable()
        failure.Rows.Add("TECHNICAL_FAILURE", "فحص الإقفال", "فشل تقني", True, 2, False,
                         SilaFiscalYearOpeningModeText.NormalizeHistoricalText(ex.Message))
        GridSteps.DataSource = failure
        SetStatus(VelratoFailureDiagnostics.CustomerFailureMessage(
                      ex, "FrmFiscalYearClosingWizard.AnalyzeAsync",
                      "الفحص الحالي: " & CurrentModeText() & " — " & ex.Message),
                  Color.Maroon)

        UpdateSummary()
        SetDetailsVisible(True)
        UpdateExecuteEnabled()
    End Sub

    ''' <summary>
    ''' A MinValue date clears the editor. Any other date is written only when the date part
    ''' differs, so identical values raise no EditValueChanged. The time of day is always dropped.
    ''' </summary>
    Private Shared Sub SetDateValue(editor As DateEdit, value As DateTime)
        If value = DateTime.MinValue Then
            If editor.EditValue IsNot Nothing Then editor.EditValue = Nothing
        ElseIf editor.EditValue Is Nothing OrElse editor.DateTime.Date <> value.Date Then
            editor.DateTime = value.Date
        End If
    End Sub

    ''' <summary>
    ''' Overwrites the box only when it is empty or still holds the last value this method wrote,
    ''' tracked per field through lastAuto. User text survives re-analysis. If "Year 2024" was
    ''' auto-filled and left as is, a later "Year 2025" replaces it, but typed text such as "Custom"
    ''' stays. A blank value changes nothing.
    ''' </summary>
    Private Shared Sub AutoFill(editor As TextEdit, ByRef lastAuto As String, value As String)
        If String.IsNullOrWhiteSpace(value) Then Return
        Dim current As String = editor.Text.Trim()
        If current = "" OrElse current = lastAuto Then
            editor.Text = value.Trim()
            lastAuto = value.Trim()
        End If
    End Sub

    ''' <summary>
    ''' Caches the result per mode for the life of the form, so the permission lookup runs at most
    ''' once per mode. Any mode other than SeparateDatabase or ZeroOnly is checked against the
    ''' same-database permission key.
    ''' </summary>
    Private Function HasExecutePermission(mode As SilaFiscalYearClosingMode) As Boolean
        Dim cached As Boolean
        If _permissionCache.TryGetValue(mode, cached) Then Return cached

        Dim permitted As Boolean
        If mode = SilaFiscalYearClosingMode.SeparateDatabase Then
            permitted = VelratoFinancialStatementsSchemaService.HasPermission("AllowFiscalYearRollover", Nothing)
        ElseIf mode = SilaFiscalYearClosingMode.ZeroOnly Then
            permitted = VelratoFinancialStatementsSchemaService.HasPermission("AllowFiscalYearZeroOnly", Nothing)
        Else
            permitted = VelratoFinancialStatementsSchemaService.HasPermission("AllowSameDatabaseClose", Nothing)
        End If

        _permissionCache(mode) = permitted
        Return permitted
    End Function

    ''' <summary>
    ''' Every mode other than SeparateDatabase is reported with the zero-only wording.
    ''' </summary>
    Private Function CurrentModeText() As String
        Return If(CurrentMode() = SilaFiscalYearClosingMode.SeparateDatabase, "ترحيل", "تصفير فقط")
    End Function

    ''' <summary>
    ''' Normalises any mode except SeparateDatabase to ZeroOnly. _changingChoice makes the
    ''' CheckedChanged handlers ignore the programmatic check, so they do not call back into this
    ''' method or request a new analysis. The callers request analysis themselves afterwards.
    ''' </summary>
    Private Sub SetSelectedMode(mode As SilaFiscalYearClosingMode)
        _currentMode = If(mode = SilaFiscalYearClosingMode.SeparateDatabase,
            SilaFiscalYearClosingMode.SeparateDatabase,
            SilaFiscalYearClosingMode.ZeroOnly)

        _changingChoice = True
        Try
            If _currentMode = SilaFiscalYearClosingMode.SeparateDatabase Then
                SelectRollover.Checked = True
            Else
                SelectZeroOnly.Checked = True
            End If
        Finally
            _changingChoice = False
        End Try

        UpdateModeControls()
    End Sub

    ''' <summary>
    ''' Shows and enables only the input group that belongs to the chosen mode. The tooltip is
    ''' switched to match, and the execute gate is re-evaluated because permission depends on mode.
    ''' </summary>
    Private Sub UpdateModeControls()
        Dim rolloverMode As Boolean = CurrentMode() = SilaFiscalYearClosingMode.SeparateDatabase
        GroupArchiveData.Visible = rolloverMode
        GroupArchiveData.Enabled = rolloverMode
        GroupZeroOnlyData.Visible = Not rolloverMode
        GroupZeroOnlyData.Enabled = Not rolloverMode
        BtnExecute.ToolTip = If(rolloverMode,
                                "تنفيذ الترحيل: إنشاء أرشيف للسنة المقفلة ثم بدء السنة الجديدة",
                                "تنفيذ التصفير: بدء السنة الجديدة في قاعدة التشغيل نفسها")
        UpdateExecuteEnabled()
    End Sub

    ''' <summary>
    ''' Accounting warnings do not disable the button. Only hard blockers, a missing analysis, a
    ''' running analysis or execution, a completed run, or missing permission do.
    ''' </summary>
    Private Sub UpdateExecuteEnabled()
        BtnExecute.Enabled = (Not _executing AndAlso Not _completedSuccessfully AndAlso Not _analyzing AndAlso
                              _analysis IsNot Nothing AndAlso Not _analysis.HasHardBlockers AndAlso
                              HasExecutePermission(CurrentMode()))
    End Sub

    Private Sub SetStatus(text As String, color As Color)
        StatusLabel.Text = text
        StatusLabel.Appearance.ForeColor = color
    End Sub

    ''' <summary>
    ''' A non-blocking row counts as passed, a blocking row with CanOverride counts as a warning,
    ''' and a blocking row without it counts as a blocker. This is the same split ViewSteps_RowStyle
    ''' uses for colours.
    ''' </summary>
    Private Sub CountSteps(ByRef passed As Integer, ByRef warnings As Integer, ByRef blockers As Integer)
        passed = 0 : warnings = 0 : blockers = 0
        If _analysis Is Nothing OrElse _analysis.Steps Is Nothing Then Return
        For Each row As DataRow In _analysis.Steps.Rows
            Dim blocking As Boolean = Convert.ToBoolean(row("IsBlocking"))
            Dim canOverride As Boolean = Convert.ToBoolean(row("CanOverride"))
            If Not blocking Then
                passed += 1
            ElseIf canOverride Then
                warnings += 1
            Else
                blockers += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' For example, five rows (three non-blocking, one overridable, one hard) give passed 3, notes
    ''' 1, blockers 1. The blockers part is left out when the count is zero.
    ''' </summary>
    Private Sub UpdateSummary()
        If _analyzing Then
            SummaryLabel.Text = "جارٍ الفحص…"
            Return
        End If
        Dim passed As Integer, warnings As Integer, blockers As Integer
        CountSteps(passed, warnings, blockers)
        Dim checks As String = "الفحص: سليم " & passed.ToString() & " · ملاحظات " & warnings.ToString()
        If blockers > 0 Then checks &= " · موانع " & blockers.ToString()
        SummaryLabel.Text = checks
    End Sub

    ''' <summary>
    ''' Returns early when the panel is already in the requested state, so the form cannot grow
    ''' twice. Resizing happens only in the Normal window state.
    ''' </summary>
    Private Sub SetDetailsVisible(show As Boolean)
        If IsDisposed OrElse DetailsPanel.Visible = show Then Return
        DetailsPanel.Visible = show
        BtnDetails.Text = If(show, "إخفاء التفاصيل", "تفاصيل الفحص")
        If WindowState <> FormWindowState.Normal Then Return
        If show Then
            ' Grows by the panel height, capped at the working area, and records the real growth
            ' so hiding shrinks by exactly that amount. For example, height 600, panel 250 and
            ' area 768 give a target of 768 and a growth of 168. The form then moves up if its
            ' bottom passes the area, but never above the area top.
            Dim area As Rectangle = Screen.FromControl(Me).WorkingArea
            Dim target As Integer = Math.Min(Height + DetailsPanel.Height, area.Height)
            _detailsGrowth = target - Height
            If _detailsGrowth > 0 Then
                Height = target
                If Bottom > area.Bottom Then Top = Math.Max(area.Top, area.Bottom - Height)
            End If
        ElseIf _detailsGrowth > 0 Then
            Height = Math.Max(MinimumSize.Height, Height - _detailsGrowth)
            _detailsGrowth = 0
        End If
    End Sub

    ''' <summary>
    ''' After a successful run the body and summary stay disabled even when busy ends. Commands are
    ''' re-enabled so the user can still close.
    ''' </summary>
    Private Sub SetInputsBusy(value As Boolean)
        _executing = value
        BodyScroll.Enabled = Not value AndAlso Not _completedSuccessfully
        SummaryPanel.Enabled = Not value AndAlso Not _completedSuccessfully
        Commands.Enabled = Not value
        UpdateExecuteEnabled()
    End Sub

    ''' <summary>
    ''' Errors from the wait form are swallowed so that a splash failure cannot abort the operation
    ''' it decorates.
    ''' </summary>
    Private Sub ShowWait()
        Try
            SplashScreenManager.ShowDefaultWaitForm("إقفال السنة", "جار تنفيذ العملية...")
        Catch
        End Try
    End Sub

    Private Sub HideWait()
        Try
            SplashScreenManager.CloseDefaultWaitForm()
        Catch
        End Try
    End Sub

    Private Sub SetBusy(value As Boolean)
        SetInputsBusy(value)
        If value Then ShowWait() Else HideWait()
    End Sub

    Private Sub BtnAnalyze_Click(sender As Object, e As EventArgs) Handles BtnAnalyze.Click
        RequestAnalysis(True)
    End Sub

    Private Sub BtnDetails_Click(sender As Object, e As EventArgs) Handles BtnDetails.Click
        SetDetailsVisible(Not DetailsPanel.Visible)
    End Sub

    ''' <summary>
    ''' Ignored while executing. OK is returned only after a successful run; otherwise Cancel.
    ''' </summary>
    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        If _executing Then Return
        DialogResult = If(_completedSuccessfully, Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.Cancel)
        Close()
    End Sub

    Private Sub BtnHelp_Click(sender As Object, e As EventArgs) Handles BtnHelp.Click
        Using help As New FrmFiscalYearClosingHelp With {.InitialSection = "OPERATION"}
            help.ShowDialog(Me)
        End Using
    End Sub

    Private Sub SelectZeroOnly_CheckedChanged(sender As Object, e As EventArgs) Handles SelectZeroOnly.CheckedChanged
        ' Skips programmatic changes and the unchecking event of the radio being cleared, so one
        ' user switch triggers only one analysis.
        If _changingChoice OrElse Not SelectZeroOnly.Checked Then Return
        SetSelectedMode(SilaFiscalYearClosingMode.ZeroOnly)
        RequestAnalysis(False)
    End Sub

    Private Sub SelectRollover_CheckedChanged(sender As Object, e As EventArgs) Handles SelectRollover.CheckedChanged
        If _changingChoice OrElse Not SelectRollover.Checked Then Return
        SetSelectedMode(SilaFiscalYearClosingMode.SeparateDatabase)
        RequestAnalysis(False)
    End Sub

    Private Sub OpeningChoice_CheckedChanged(sender As Object, e As EventArgs) _
        Handles SelectOpeningJournalInventory.CheckedChanged, SelectOpeningJournal.CheckedChanged,
                SelectDirectOpening.CheckedChanged
        ' Ignored while ApplyAnalysis or another fill is running, so refreshing the form does not
        ' re-trigger analysis.
        If _updating Then Return
        RequestAnalysis(False)
    End Sub

    Private Function CurrentOpeningModeText() As String
        Dim text As String = SilaFiscalYearOpeningModeText.DisplayName(CurrentOpeningMode())
        Return If(text.Trim() <> "", text, "لم يُحدد بعد")
    End Function

    ''' <summary>
    ''' Derives the period end as one year minus a day. For example, 2025-01-01 gives 2025-12-31,
    ''' and 2024-02-29 gives 2025-02-28 minus one day, which is 2025-02-27. _updating keeps the
    ''' end-date handler from requesting its own analysis, so exactly one request is made here.
    ''' </summary>
    Private Sub NewPeriodFromDate_EditValueChanged(sender As Object, e As EventArgs) _
        Handles NewPeriodFromDate.EditValueChanged
        If _updating OrElse NewPeriodFromDate.EditValue Is Nothing Then Return
        Dim start As DateTime = NewPeriodFromDate.DateTime.Date
        _updating = True
        Try
            NewPeriodToDate.DateTime = start.AddYears(1).AddDays(-1)
            AutoFill(NewPeriodName, _autoNewName, "السنة المالية " & start.Year.ToString())
        Finally
            _updating = False
        End Try
        RequestAnalysis(False)
    End Sub

    Private Sub NewPeriodToDate_EditValueChanged(sender As Object, e As EventArgs) _
        Handles NewPeriodToDate.EditValueChanged
        If _updating OrElse NewPeriodToDate.EditValue Is Nothing Then Return
        RequestAnalysis(False)
    End Sub

    Private Sub ArchiveDatabaseName_EditValueChanged(sender As Object, e As EventArgs) _
        Handles ArchiveDatabaseName.EditValueChanged
        If _updating Then Return
        RequestAnalysis(False)
    End Sub

    ''' <summary>
    ''' Builds a three-column list: the opening-balance method, the archive closing-journal choice
    ''' (rollover only), and the two backup results when preparation is passed, each showing its
    ''' path if verified and its error otherwise. It then adds every blocking step, both overridable
    ''' and hard.
    ''' </summary>
    Private Function BuildOverrideRows(Optional backupPreparation As SilaFiscalYearBackupPreparationResult = Nothing) As DataTable
        Dim table As New DataTable("AccountingOverrideRows")
        table.Columns.Add("ItemName", GetType(String))
        table.Columns.Add("StatusText", GetType(String))
        table.Columns.Add("Details", GetType(String))
        table.Rows.Add("أسلوب إثبات الأرصدة الافتتاحية", "اختيار المحاسب", CurrentOpeningModeText())
        If CurrentMode() = SilaFiscalYearClosingMode.SeparateDatabase Then _
            table.Rows.Add("القيد الختامي داخل الأرشيف", "اختياري",
                           If(CreateArchiveClosingJournal.Checked,
                              "طلب المحاسب إنشاءه، وتعذره لا يمنع الترحيل.",
                              "لن ينشئ النظام قيداً ختامياً داخل الأرشيف."))
        If backupPreparation IsNot Nothing Then _
            table.Rows.Add("النسخة الاحتياطية الأولى",
                           If(backupPreparation.FirstVerified, "صالحة", "تعذرت"),
                           If(backupPreparation.FirstVerified, backupPreparation.BackupPath1, backupPreparation.BackupError1))
        If backupPreparation IsNot Nothing Then _
            table.Rows.Add("النسخة الاحتياطية الثانية",
                           If(backupPreparation.SecondVerified, "صالحة", "تعذرت"),
                           If(backupPreparation.SecondVerified, backupPreparation.BackupPath2, backupPreparation.BackupError2))

        If _analysis Is Nothing OrElse _analysis.Steps Is Nothing Then Return table
        For Each row As DataRow In _analysis.Steps.Rows
            If Convert.ToBoolean(row("IsBlocking")) Then
                table.Rows.Add(Convert.ToString(row("StepName")),
                               Convert.ToString(row("StatusText")),
                               Convert.ToString(row("Details")))
            End If
        Next
        Return table
    End Function

    ''' <summary>
    ''' Runs only when the input dialog returns OK. The service call is synchronous on the UI
    ''' thread, and markWizardCompleted stays False, so a resumed run does not lock the wizard.
    ''' </summary>
    Private Sub BtnResume_Click(sender As Object, e As ItemClickEventArgs) Handles BtnResume.ItemClick
        Using input As New FrmFiscalYearClosingActionInput With {.InputKind = SilaFiscalYearClosingActionInputKind.ResumeRun}
            If input.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return
            Dim result As VelratoFiscalYearClosingResult = SilaFiscalYearClosingService.Resume(input.RolloverID)
            ShowClosingResult(result, "استكمال العملية", False)
        End Using
    End Sub

    ''' <summary>
    ''' A null result is shown as a technical failure.
    ''' </summary>
    Private Sub ShowClosingResult(result As VelratoFiscalYearClosingResult, actionCaption As String,
                                  Optional markWizardCompleted As Boolean = False)
        If result Is Nothing Then
            ShowTechnicalFailure(actionCaption, "لم ترجع الخدمة نتيجة للعملية.")
            Return
        End If

        Dim message As String = SilaFiscalYearOpeningModeText.NormalizeHistoricalText(result.Message)
        Dim steps As DataTable = result.Steps
        ' On failure, steps that already contain a hard blocker explain the failure themselves.
        ' Otherwise an execution-failure row carrying the message is appended, and a fresh steps
        ' table is created first if none came back.
        If Not result.Success Then
            Dim hasPersistedBlocker As Boolean = False
            If steps IsNot Nothing AndAlso steps.Columns.Contains("IsBlocking") Then
                For Each row As DataRow In steps.Rows
                    If Convert.ToBoolean(row("IsBlocking")) AndAlso Not Convert.ToBoolean(row("CanOverride")) Then _
                        hasPersistedBlocker = True
                Next
            End If
            If Not hasPersistedBlocker Then
                If steps Is Nothing OrElse steps.Columns.Count = 0 Then _
                    steps = VelratoFiscalYearClosingAnalysisResult.CreateStepsTable()
                steps.Rows.Add("EXECUTION_FAILURE", actionCaption, "فشل التنفيذ", True, 2, False, message)
            End If
        End If
        ' The grid is replaced only when there is at least one row to show.
        If steps IsNot Nothing AndAlso steps.Rows.Count > 0 Then GridSteps.DataSource = steps
        SetStatus(actionCaption & " — " & message, If(result.Success, Color.DarkGreen, Color.Maroon))
        If Not result.Success Then SetDetailsVisible(True)

        ' Completion locks the wizard. The debounce timer is stopped so a pending re-analysis
        ' cannot run afterwards, and analysis, inputs and execution are disabled.
        If result.Success AndAlso markWizardCompleted Then
            _completedSuccessfully = True
            DebounceTimer.Stop()
            BtnAnalyze.Enabled = False
            BodyScroll.Enabled = False
            BtnExecute.Text = "اكتملت العملية"
            BtnExecute.Enabled = False
        End If
        XtraMessageBox.Show(If(result.Success,
                               "اكتملت العملية. راجع الحالة والتفاصيل الظاهرة في المعالج قبل الإغلاق.",
                               "لم تكتمل العملية. السبب:" & Environment.NewLine & message),
                            actionCaption, MessageBoxButtons.OK,
                            If(result.Success, MessageBoxIcon.Information, MessageBoxIcon.Warning))
    End Sub

    ''' <summary>
    ''' Writes the summary text directly with one blocker, because the failure row is not part of
    ''' _analysis and CountSteps would report zeros.
    ''' </summary>
    Private Sub ShowTechnicalFailure(actionCaption As String, details As String)
        Dim message As String = SilaFiscalYearOpeningModeText.NormalizeHistoricalText(details)
        Dim failure As DataTable = VelratoFiscalYearClosingAnalysisResult.CreateStepsTable()
        failure.Rows.Add("TECHNICAL_FAILURE", actionCaption, "فشل تقني", True, 2, False, message)
        GridSteps.DataSource = failure
        SummaryLabel.Text = "الفحص: سليم 0 · ملاحظات 0 · موانع 1"
        SetStatus(actionCaption & " — " & message, Color.Maroon)
        SetDetailsVisible(True)
        XtraMessageBox.Show("تعذر إكمال العملية. راجع تفاصيل الفشل التقني الظاهرة في المعالج.",
                            actionCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub FrmFiscalYearClosingWizard_FormClosing(sender As Object, e As FormClosingEventArgs) _
        Handles Me.FormClosing
        ' Cancels every close, including from the title bar, while a run is executing. The
        ' debounce timer is stopped so no analysis fires during teardown, and a completed run
        ' forces OK.
        If _executing Then
            e.Cancel = True
            Return
        End If
        DebounceTimer.Stop()
        If _completedSuccessfully Then DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub ViewSteps_RowStyle(sender As Object, e As RowStyleEventArgs) Handles ViewSteps.RowStyle
        ' Negative handles are not data rows and are skipped. Colours follow the same three-way
        ' split as CountSteps, and the theme helper is applied last, after the colours are set.
        If e.RowHandle < 0 Then Return
        Dim blocking As Boolean = Convert.ToBoolean(ViewSteps.GetRowCellValue(e.RowHandle, "IsBlocking"))
        Dim canOverride As Boolean = Convert.ToBoolean(ViewSteps.GetRowCellValue(e.RowHandle, "CanOverride"))
        If blocking AndAlso canOverride Then
            e.Appearance.ForeColor = Color.DarkOrange : e.Appearance.BackColor = Color.LemonChiffon
        ElseIf blocking Then
            e.Appearance.ForeColor = Color.Maroon : e.Appearance.BackColor = Color.MistyRose
        Else
            e.Appearance.ForeColor = Color.DarkGreen
        End If
        VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
    End Sub

    ''' <summary>
    ''' Load errors are ignored so the first analysis still runs. The IsDisposed check covers the
    ''' form closing while the await was pending.
    ''' </summary>
    Private Async Sub FrmFiscalYearClosingWizard_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Await LoadAutoPeriodAsync()
        Catch
        End Try
        If IsDisposed Then Return
        RequestAnalysis(True)
    End Sub

    ''' <summary>
    ''' The schema check and period load run off the UI thread. A non-empty string from
    ''' EnsureSchema, or any exception, is treated as "no periods".
    ''' </summary>
    Private Async Function LoadAutoPeriodAsync() As Task
        Dim table As DataTable = Nothing
        Try
            table = Await Task.Run(Function() As DataTable
                                       If VelratoFinancialStatementsSchemaService.EnsureSchema(Nothing) <> "" Then Return Nothing
                                       Return VelratoFinancialStatementsSchemaService.LoadPeriods(Nothing)
                                   End Function)
        Catch
            table = Nothing
        End Try
        If IsDisposed Then Return
        ' The auto values are reset before picking. With no picked row, InitialPeriodID is used
        ' when positive and the name stays empty, so ApplyAnalysis falls back to the generic year
        ' label. A null PeriodName becomes an empty string.
        _autoPeriodID = 0
        _autoPeriodName = ""
        Dim row As DataRow = Nothing
        If table IsNot Nothing Then row = PickAutoPeriod(table)
        If row IsNot Nothing Then
            _autoPeriodID = Convert.ToInt64(row("PeriodID"))
            _autoPeriodName = If(row.IsNull("PeriodName"), "", Convert.ToString(row("PeriodName")).Trim())
        ElseIf InitialPeriodID > 0 Then
            _autoPeriodID = InitialPeriodID
        End If
    End Function

End Class
