' Runs the fiscal-year closing analysis off the UI thread and drives execution of the selected
' closing mode. The two paths are linked by a request serial. Each fresh request increments
' _requestSerial, and a result is applied only if the serial it captured still matches. The
' _analysisRunning flag keeps at most one analysis loop alive. Execution forces a fresh analysis
' first. It then validates the opening mode, the start date and blockers, prepares backups in the
' background, asks for confirmation, and finally runs the service's Execute in the background and
' shows its result.
Imports System.Drawing
Imports System.Threading.Tasks
Imports DevExpress.XtraEditors
Partial Public Class FrmFiscalYearClosingWizard
    Inherits XtraForm

#Region "تحليل الحالة (في الخلفية)"

    ''' <summary>يُشغّل الفحص في الخلفية ويطبّق نتيجة أحدث طلب.</summary>
    Private Async Sub AnalysisLoopAsync()
        ' Re-entrant calls return at once. The flag is set before the first Await, so a second
        ' call on the UI thread always sees it.
        If _analysisRunning Then Exit Sub
        _analysisRunning = True
        Try
            Do
                If IsDisposed Then Exit Do
                ' The serial is captured before analysing. If it changes during the await, this
                ' result is treated as stale.
                Dim forSerial As Integer = _requestSerial
                ' The analysis request is built on the UI thread. It carries no approval, an empty
                ' approval text, both flags false, and no backup preparation.
                Dim request = BuildRequest(False, "", False, False, Nothing)
                Dim result As VelratoFiscalYearClosingAnalysisResult = Nothing
                Dim analysisError As Exception = Nothing
                Try
                    ' Exceptions are kept in analysisError instead of propagating, so the stale
                    ' check below still runs first.
                    result = Await Task.Run(Function() SilaFiscalYearClosingService.Analyze(request))
                Catch ex As Exception
                    analysisError = ex
                End Try

                ' The form may have closed during the await, so no controls are touched after
                ' disposal.
                If IsDisposed Then Exit Do

                ' Stale results and stale errors are dropped without any UI update. When the loop
                ' reruns, _analysisRunning stays set the whole time.
                If forSerial <> _requestSerial Then
                    ' وصل طلب أحدث أثناء الفحص: أعِد الفحص إن لم يتكفّل المؤقت به.
                    If Not DebounceTimer.Enabled Then Continue Do
                Else
                    If analysisError IsNot Nothing Then
                        ShowAnalysisFailure(analysisError)
                    Else
                        ' Only a result whose serial matches the latest request reaches the UI.
                        ApplyAnalysis(result, forSerial)
                    End If
                End If
                ' Any pass that does not Continue ends the loop.
                Exit Do
            Loop
        Catch ex As Exception
            ' Unexpected failures outside the Analyze call clear _analysis. ExecuteCoreAsync then
            ' stops rather than using an old result.
            _analyzing = False
            _analysis = Nothing
            SetStatus(VelratoFailureDiagnostics.CustomerFailureMessage(
                              ex, NameOf(FrmFiscalYearClosingWizard) & ".AnalysisLoopAsync",
                              "تعذر الفحص: " & ex.Message), Color.Maroon)
            UpdateSummary()
            UpdateExecuteEnabled()
        Finally
            ' The flag is always released, so later requests can start a new loop.
            _analysisRunning = False
        End Try
    End Sub

    ''' <summary>يوقف المؤقت ويطلب فحصًا جديدًا، وينتظر انتهاء الفحص الجاري ثم الفحص الجديد.</summary>
    Private Async Function RunFreshAnalysisAsync() As Task
        ' Stopping the timer keeps a debounced analysis from competing with this one.
        DebounceTimer.Stop()
        ' Incrementing the serial marks any in-flight analysis as stale.
        _requestSerial += 1
        _analyzing = True
        UpdateSummary()
        ' Polls every 40 ms, because AnalysisLoopAsync is an Async Sub and cannot be awaited. With
        ' the timer stopped, that loop reruns itself for the new serial.
        Do While _analysisRunning
            Await Task.Delay(40)
            If IsDisposed Then Exit Function
        Loop
        ' If _analyzedSerial already equals the current request serial, no second run is started.
        If IsDisposed OrElse _analyzedSerial = _requestSerial Then Exit Function
        AnalysisLoopAsync()
        Do While _analysisRunning
            Await Task.Delay(40)
            If IsDisposed Then Exit Function
        Loop
    End Function

#End Region

#Region "التنفيذ"

    Private Async Sub BtnExecute_Click(sender As Object, e As EventArgs) Handles BtnExecute.Click

        ' Clicks are ignored after a successful closing or while an execution is running.
        If _completedSuccessfully OrElse _executing Then Exit Sub

        Await ExecuteModeAsync(CurrentMode())

    End Sub

    Private Async Function ExecuteModeAsync(ByVal mode As SilaFiscalYearClosingMode) As Task

        If _executing Then Exit Function

        ' ثبّت الوضع المختار وتحقق من الصلاحية قبل قفل المدخلات.
        SetSelectedMode(mode)
        If Not HasExecutePermission(mode) Then
            XtraMessageBox.Show("لا تملك صلاحية تنفيذ " & CurrentModeText() & ".", "صلاحيات العملية",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Function
        End If
        ' Inputs stay locked for the whole execution. The Finally block unlocks them even on early
        ' exit or failure, unless the form is gone.
        SetInputsBusy(True)
        Try
            Await ExecuteCoreAsync(mode)
        Finally
            If Not IsDisposed Then SetInputsBusy(False)
        End Try

    End Function

    Private Async Function ExecuteCoreAsync(ByVal mode As SilaFiscalYearClosingMode) As Task
        ' Execution always checks an analysis that reflects the current inputs. A failed analysis
        ' leaves _analysis empty and stops here.
        Await RunFreshAnalysisAsync()
        If IsDisposed OrElse _analysis Is Nothing Then Exit Function

        ' لا تنفيذ قبل اختيار أسلوب إثبات الأرصدة الافتتاحية.
        If CurrentOpeningMode() = SilaFiscalYearOpeningMode.Unspecified Then
            XtraMessageBox.Show("اختر أسلوب إثبات الأرصدة الافتتاحية من مجموعة «أرصدة أول المدة» قبل التنفيذ.",
                                "أسلوب إثبات الأرصدة الافتتاحية", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            SelectOpeningJournalInventory.Focus()
            Exit Function
        End If

        ' A missing date, or one not after Date.MinValue, counts as unset.
        If NewPeriodFromDate.EditValue Is Nothing OrElse NewPeriodFromDate.DateTime.Date <= Date.MinValue Then
            XtraMessageBox.Show("حدد تاريخ بداية السنة الجديدة.", "بداية السنة الجديدة",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            NewPeriodFromDate.Focus()
            Exit Function
        End If
        ' Hard blockers, or an analysis that forbids overriding, stop execution and reveal the
        ' details.
        If _analysis.HasHardBlockers OrElse Not _analysis.CanExecuteWithOverride Then
            SetDetailsVisible(True)
            XtraMessageBox.Show("توجد أخطاء فنية أو بنيوية مانعة لا يمكن تجاوزها. راجع البنود الحمراء في جدول الفحص.",
                                "تعذر تنفيذ " & CurrentModeText(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Function
        End If
        Dim backupPreparation As SilaFiscalYearBackupPreparationResult = Nothing
        Try
            ShowWait()
            ' The request reads the form, so it is built before the background task.
            Dim backupRequest = BuildRequest()
            ' Backups are prepared before confirmation, so their verification result can gate the
            ' separate-database mode below.
            backupPreparation = Await Task.Run(Function() SilaFiscalYearClosingService.PrepareBackups(backupRequest))
        Catch ex As Exception
            HideWait()
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر اختبار النسخ الاحتياطي.", ex,
                                                        NameOf(FrmFiscalYearClosingWizard) & ".ExecuteModeAsync",
                                                        Me, "تعذر اختبار النسخ الاحتياطي: " & ex.Message,
                                                        MessageBoxIcon.Exclamation, "")
            Exit Function
        Finally
            HideWait()
        End Try
        ' ترحيل قاعدة مستقلة يتطلّب نسخة مثبتة (لا ينفّذ أي جزء عملي بلا نجاح/تحقق).
        If mode = SilaFiscalYearClosingMode.SeparateDatabase _
           AndAlso (backupPreparation Is Nothing OrElse Not backupPreparation.AnyVerified) Then
            ' Separate-database mode needs at least one verified backup; other modes continue
            ' without one.
            XtraMessageBox.Show("تعذر إنشاء أي نسخة صالحة لتكوين قاعدة الأرشيف. لم تُمسح قاعدة التشغيل.",
                                "تعذر الترحيل", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Function
        End If

        ' Approval is fixed as granted with a standard text. The Yes/No dialog below is the only
        ' user consent.
        Dim approved As Boolean = True
        Dim approvalText As String = "إقرار من معالج الإقفال"

        ' اجمع البنود المانعة القابلة للتجاوز لعرضها في رسالة التأكيد.
        Dim advisories As New List(Of String)
        If _analysis IsNot Nothing AndAlso _analysis.Steps IsNot Nothing Then
            ' Hard blockers were already excluded above, so IsBlocking rows are listed as
            ' non-preventing notes. With 11 such rows, the dialog shows 8 and then a line counting
            ' 3 others.
            For Each row As DataRow In _analysis.Steps.Rows
                If Convert.ToBoolean(row("IsBlocking")) Then
                    advisories.Add("• " & Convert.ToString(row("StepName")))
                End If
            Next
        End If
        ' The wording depends on the mode. Only the separate-database text mentions the archive
        ' end date from the analysis.
        If XtraMessageBox.Show(
               If(mode = SilaFiscalYearClosingMode.SeparateDatabase,
                  "سيُنشأ أرشيف للسنة حتى " & _analysis.PeriodToDate.ToString("yyyy-MM-dd") _
                  & "، وتبدأ السنة الجديدة في " & Convert.ToDateTime(NewPeriodFromDate.EditValue).ToString("yyyy-MM-dd") _
                  & " بأرصدتها ومخزونها.",
                  "ستُصفّر حركة السنة وتبدأ السنة الجديدة في " & Convert.ToDateTime(NewPeriodFromDate.EditValue).ToString("yyyy-MM-dd") _
                  & " بأرصدتها ومخزونها.") _
               & If(advisories.Count = 0, "",
                    Environment.NewLine & Environment.NewLine & "ملاحظات لا تمنع الترحيل:" & Environment.NewLine _
                    & String.Join(Environment.NewLine, advisories.Take(8)) _
                    & If(advisories.Count > 8, Environment.NewLine & "• و" & (advisories.Count - 8).ToString() & " أخرى في جدول الفحص", "")) _
               & Environment.NewLine & Environment.NewLine & "هل تريد الاستمرار؟",
               CurrentModeText(), MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Exit Function
        End If

        Try
            ShowWait()
            ' The final request carries the approval, both flags true, and the backup preparation
            ' result.
            Dim request = BuildRequest(approved, approvalText, True, True, backupPreparation)
            Dim r As VelratoFiscalYearClosingResult =
                Await Task.Run(Function() SilaFiscalYearClosingService.Execute(request))
            HideWait()
            ' The grid is replaced only when the result actually has step rows.
            If r.Steps IsNot Nothing AndAlso r.Steps.Rows.Count > 0 Then GridSteps.DataSource = r.Steps
            ShowClosingResult(r, CurrentModeText(), True)
        Catch ex As Exception
            HideWait()
            ' Any execution failure is reported with the mode text and the exception message.
            ShowTechnicalFailure(CurrentModeText(), ex.Message)
        Finally
            HideWait()
        End Try

    End Function

#End Region

End Class
