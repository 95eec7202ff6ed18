' Part of a fiscal-year closing wizard form. On load it resets the opening-method and new-period
' inputs, picks a closing mode and enables the reopen and adjustment buttons by permission. Edits
' call RequestAnalysis, which bumps a request serial and either runs the analysis loop at once or
' restarts a debounce timer whose tick runs it only when the analysed serial lags behind.
' BuildRequest gathers the period, mode, opening method, names, dates and override and backup
' options into one closing request.
Partial Public Class FrmFiscalYearClosingWizard
    Inherits DevExpress.XtraEditors.XtraForm

    ' ملخص 

    Public Property InitialPeriodID As Long

    Private Sub FrmFiscalYearClosingWizard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' While _updating is set, RequestAnalysis returns early, so these resets start no
        ' analysis; Finally clears the flag even if a reset throws.
        _updating = True
        Try
            SelectDirectOpening.Checked = False
            SelectOpeningJournal.Checked = False
            SelectOpeningJournalInventory.Checked = True

            NewPeriodFromDate.EditValue = Nothing
            NewPeriodToDate.EditValue = Nothing
        Finally
            _updating = False
        End Try

        ' SeparateDatabase when InitialMode asks for it; otherwise ZeroOnly when InitialMode is
        ' ZeroOnly or SeparateDatabase lacks execute permission; otherwise SeparateDatabase. For
        ' example, InitialMode ZeroOnly gives ZeroOnly whatever the permission.
        _currentMode = CType(
            If(InitialMode = SilaFiscalYearClosingMode.SeparateDatabase,
               SilaFiscalYearClosingMode.SeparateDatabase,
               If(InitialMode = SilaFiscalYearClosingMode.ZeroOnly OrElse Not HasExecutePermission(SilaFiscalYearClosingMode.SeparateDatabase),
                  SilaFiscalYearClosingMode.ZeroOnly,
                  SilaFiscalYearClosingMode.SeparateDatabase)),
            SilaFiscalYearClosingMode)
        SetSelectedMode(_currentMode)

        BtnReopenArchive.Enabled = VelratoFinancialStatementsSchemaService.HasPermission("AllowReopenFiscalYear", Nothing)
        ' Building an adjustment is gated by the same reopen permission as the archive button.
        BtnBuildAdjustment.Enabled = BtnReopenArchive.Enabled
        BtnPostAdjustment.Enabled = VelratoFinancialStatementsSchemaService.HasPermission("AllowPostPriorYearAdjustment", Nothing)
        UpdateSummary()
        UpdateExecuteEnabled()
    End Sub
    Private Function PickAutoPeriod(periods As DataTable) As DataRow
        ' Only rows with PeriodKind 1 qualify, newest ToDate first and higher PeriodID on ties.
        ' The first match wins in this order: InitialPeriodID, then FromDate equal to the company
        ' year start, then the first row not marked TarheelCompleted. Returns Nothing when nothing
        ' matches.
        Dim candidates As DataRow() = periods.Select("PeriodKind=1", "ToDate DESC, PeriodID DESC")
        If candidates.Length = 0 Then Return Nothing

        If InitialPeriodID > 0 Then
            For Each r As DataRow In candidates
                If Convert.ToInt64(r("PeriodID")) = InitialPeriodID Then Return r
            Next
        End If

        Dim companyStart As Date = CompanyYearStart()
        ' Date.MinValue means no year start could be read, so this step is skipped.
        If companyStart <> Date.MinValue Then
            For Each r As DataRow In candidates
                If Not r.IsNull("FromDate") AndAlso Convert.ToDateTime(r("FromDate")).Date = companyStart Then Return r
            Next
        End If

        For Each r As DataRow In candidates
            ' A null TarheelCompleted counts as not completed.
            If r.IsNull("TarheelCompleted") OrElse Not Convert.ToBoolean(r("TarheelCompleted")) Then Return r
        Next

        Return Nothing
    End Function

    Private Shared Function CompanyYearStart() As Date
        ' Any failure while reading YearStartDate is swallowed and falls through to Date.MinValue.
        Try
            If ProgDr IsNot Nothing AndAlso Not IsDBNull(ProgDr("YearStartDate")) Then
                Return CDate(ProgDr("YearStartDate")).Date
            End If
        Catch
        End Try
        Return Date.MinValue
    End Function

    Private Function CurrentPeriodID() As Long
        Return _autoPeriodID
    End Function

    Private Function CurrentMode() As SilaFiscalYearClosingMode
        Return _currentMode
    End Function

    Private Function BuildRequest(Optional allowAccountingOverride As Boolean = False,
                                  Optional overrideReason As String = "",
                                  Optional acceptFallback As Boolean = False,
                                  Optional allowBackupOverride As Boolean = False,
                                  Optional backupPreparation As SilaFiscalYearBackupPreparationResult = Nothing) As SilaFiscalYearClosingRequest
        ' The archive closing journal is requested only in SeparateDatabase mode with its box
        ' checked. Empty dates become Date.MinValue, and backup fields become empty strings when
        ' no preparation result is given.
        Return New SilaFiscalYearClosingRequest With {
            .PeriodID = CurrentPeriodID(),
            .Mode = CurrentMode(),
            .OpeningMode = CurrentOpeningMode(),
            .CreateArchiveClosingJournal = (CurrentMode() = SilaFiscalYearClosingMode.SeparateDatabase AndAlso CreateArchiveClosingJournal.Checked),
            .ArchiveDatabaseName = ArchiveDatabaseName.Text.Trim(),
            .ArchiveCompanyName = ArchiveCompanyName.Text.Trim(),
            .OldPeriodName = OldPeriodName.Text.Trim(),
            .NewPeriodName = NewPeriodName.Text.Trim(),
            .NewPeriodFromDate = If(NewPeriodFromDate.EditValue Is Nothing, Date.MinValue, NewPeriodFromDate.DateTime.Date),
            .NewPeriodToDate = If(NewPeriodToDate.EditValue Is Nothing, Date.MinValue, NewPeriodToDate.DateTime.Date),
            .AllowAccountingOverride = allowAccountingOverride,
            .OverrideReason = overrideReason,
            .AcceptOpeningFallback = acceptFallback,
            .AllowBackupOverride = allowBackupOverride,
            .PreparedBackupPath1 = If(backupPreparation Is Nothing, "", backupPreparation.BackupPath1),
            .PreparedBackupPath2 = If(backupPreparation Is Nothing, "", backupPreparation.BackupPath2),
            .PreparedBackupError1 = If(backupPreparation Is Nothing, "", backupPreparation.BackupError1),
            .PreparedBackupError2 = If(backupPreparation Is Nothing, "", backupPreparation.BackupError2)
        }
    End Function

    Private Function CurrentOpeningMode() As SilaFiscalYearOpeningMode
        ' Checked in this order, so the first checked option wins; Unspecified when none is
        ' checked.
        If SelectDirectOpening.Checked Then Return SilaFiscalYearOpeningMode.LegacyCardBalances
        If SelectOpeningJournal.Checked Then Return SilaFiscalYearOpeningMode.OpeningJournalOnly
        If SelectOpeningJournalInventory.Checked Then Return SilaFiscalYearOpeningMode.OpeningJournalAndInventory
        Return SilaFiscalYearOpeningMode.Unspecified
    End Function

    Private Sub RequestAnalysis(Optional immediate As Boolean = False)
        ' No analysis while resetting, executing, after a successful close, or once disposed.
        If _updating OrElse _executing OrElse _completedSuccessfully OrElse IsDisposed Then Return
        ' The serial lets the timer tick tell whether a newer request is still unanalysed.
        _requestSerial += 1
        _analyzing = True
        UpdateSummary()
        UpdateExecuteEnabled()
        ' Stopping before starting restarts the countdown, so a burst of edits yields one analysis
        ' after the last pause.
        DebounceTimer.Stop()
        If immediate Then
            AnalysisLoopAsync()
        Else
            DebounceTimer.Start()
        End If
    End Sub

    Private Sub DebounceTimer_Tick(sender As Object, e As EventArgs) Handles DebounceTimer.Tick
        DebounceTimer.Stop()
        ' Runs only when the latest request serial has not yet been analysed.
        If _analyzedSerial <> _requestSerial Then
            AnalysisLoopAsync()
        End If
    End Sub
End Class
