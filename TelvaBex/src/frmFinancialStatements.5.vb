' Drives the form's period, branch and issue selection through to the statement package shown on
' screen. ReloadPeriodsAsync makes sure the schema exists, loads the periods, creates one annual
' period when none exist, binds and selects a period, then loads the header, the issues and the
' package in that order. ShowSelectedPackageAsync reads a scoped draft when a single branch is
' selected, and otherwise an approved issue or a computed package. The three change handlers
' re-run that path, and the shared _loading flag stops a cascade while code sets lookup values.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Partial Public Class FrmFinancialStatements
    Inherits XtraForm

#Region "الدورة المستندية"
    ''' <summary>يعيد تحميل قائمة الفترات ومدى التحكم ثم يحدد الفترة المطلوبة او الفترة الحالية.</summary>
    Private Async Function ReloadPeriodsAsync(Optional selectedPeriodID As Long = 0) As Task
        Try
            SetBusy(True)
            ' The schema check runs off the UI thread, and any non-empty returned text is treated
            ' as a failure and rethrown so the Catch below reports it.
            Dim failure = Await Task.Run(Function() VelratoFinancialStatementsSchemaService.EnsureSchema(Nothing))
            If failure <> "" Then Throw New Exception(failure)
            _periods = Await Task.Run(Function() VelratoFinancialStatementsSchemaService.LoadPeriods(Nothing))
            If _periods.Rows.Count = 0 Then
                Dim initialStart As Date
                Dim initialEnd As Date

                ' If ProgDr has no usable YearStartDate, the start falls back to InitialFromDate
                ' and then to the first day of the current year.
                Try
                    initialStart = CDate(ProgDr("YearStartDate")).Date
                Catch
                    initialStart = If(InitialFromDate.HasValue, InitialFromDate.Value.Date, New Date(Date.Today.Year, 1, 1))
                End Try

                ' The end is one year after the start minus one day, so a start on the first of a
                ' month ends on the last day of the previous month a year later.
                initialEnd = initialStart.AddYears(1).AddDays(-1)
                Dim initialResult = Await Task.Run(Function()
                                                       ' The new period is named after its start year.
                                                       Return VelratoFinancialStatementsSchemaService.SavePeriod(0L, initialStart.Year.ToString(), initialStart, initialEnd, SilaFinancialPeriodKind.Annual,
                                                                    VelratoFinancialStatementsSchemaService.DefaultProfile(initialStart), 1D, True)
                                                   End Function)

                If Not initialResult.Success Then Throw New Exception(initialResult.Message)
                ' The caller's requested ID is replaced so the period that was just created
                ' becomes the selection.
                selectedPeriodID = initialResult.ID
                _periods = Await Task.Run(Function() VelratoFinancialStatementsSchemaService.LoadPeriods(Nothing))
            End If
            PeriodLookup.Properties.DataSource = _periods
            PeriodLookup.Properties.DisplayMember = "PeriodName"
            PeriodLookup.Properties.ValueMember = "PeriodID"
            ' Zero means the caller asked for no particular period, so FindInitialPeriod picks
            ' one.
            If selectedPeriodID = 0 Then selectedPeriodID = FindInitialPeriod()
            ' Setting the value under _loading stops PeriodLookup_EditValueChanged from starting a
            ' second load. Finally restores the flag even if the assignment throws.
            Dim wasLoading = _loading
            _loading = True
            Try
                PeriodLookup.EditValue = selectedPeriodID
            Finally
                _loading = wasLoading
            End Try
            LoadSelectedPeriodHeader()
            ' Issues are reloaded before the package because ShowSelectedPackageAsync reads
            ' CurrentIssueID.
            ReloadIssues(0)
            Await ShowSelectedPackageAsync()
        Catch ex As Exception
            ' Any failure in the chain lands here, and Finally still clears the busy state.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFinancialStatements.ReloadPeriodsAsync", Me, ex.Message, MessageBoxIcon.Hand, "")
        Finally
            SetBusy(False)
        End Try
    End Function

    ''' <summary>يقرأ الحزمة القياسية للفترة الحالية ويربطها بشاشة العرض.</summary>
    Private Async Function ShowSelectedPackageAsync() As Task
        Dim periodID = CurrentPeriodID()
        ' With no period selected it returns before SetBusy, so the busy state is left unchanged.
        If periodID = 0 Then Return
        Try
            SetBusy(True)
            ' A stored scope failure short-circuits the read and clears the request and scope
            ' fields so stale values are not reused.
            If _scopeFailure IsNot Nothing Then
                _currentRequest = Nothing
                _currentScope = Nothing
                _currentScopeSource = Nothing
                BindUnavailable(_scopeFailure)
                Return
            End If
            If SingleBranchSelected() Then
                _currentRequest = SilaFinancialStatementsService.GetRequestForPeriod(periodID)
                If _currentRequest Is Nothing Then Throw New Exception("تعذر قراءة الفترة المالية.")
                ' Selector index 1 gives a scale of 1000, and any other index gives 1.
                _currentRequest.DisplayScale = If(DisplayScaleName.SelectedIndex = 1, 1000D, 1D)
                Dim connectionString = VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing)
                Dim selectedBranch = CurrentBranchSelection()
                ' The request and branch are copied to locals so the background lambda reads no
                ' form fields, and scope is filled inside the lambda through the closure.
                Dim request = _currentRequest
                Dim scope = Nothing
                Dim scopedResult = Await Task.Run(Function()
                                                      scope = SilaFinancialStatementsScopedRead.CaptureScope(connectionString, selectedBranch)
                                                      Return SilaFinancialStatementsScopedRead.ReadDraft(request, scope)
                                                  End Function)
                ' The scope and package are kept only for a complete read that returned a package,
                ' and on any other state the scope is cleared while _currentPackage keeps its
                ' previous value.
                If scopedResult.State = SilaFinancialReadState.Complete AndAlso scopedResult.Package IsNot Nothing Then
                    _currentScope = scope
                    _currentScopeSource = connectionString
                    _currentPackage = scopedResult.Package
                    BindPackage()
                Else
                    _currentScope = Nothing
                    _currentScopeSource = Nothing
                    BindUnavailable(scopedResult)
                End If
                Return
            End If
            ' السماح بعرض المعلومات المعتمدة حتى عند اختيار ما هو اكبر من فرع واحد
            _currentScope = Nothing
            _currentScopeSource = Nothing
            Dim issueID = CurrentIssueID()
            If issueID <> 0 Then
                _currentPackage = Await Task.Run(Function()
                                                 Return SilaFinancialStatementsService.LoadApproved(issueID)
                                                 End Function)
                ' On the approved path the request is read after the package, without a null check
                ' and without setting the display scale.
                _currentRequest = SilaFinancialStatementsService.GetRequestForPeriod(periodID)
            Else
                _currentRequest = SilaFinancialStatementsService.GetRequestForPeriod(periodID)
                If _currentRequest Is Nothing Then Throw New Exception("تعذر قراءة الفترة المالية.")
                _currentRequest.DisplayScale = If(DisplayScaleName.SelectedIndex = 1, 1000D, 1D)
                ' The package is built by GetStatementPackage on a background thread, using the
                ' request and scale prepared just above.
                _currentPackage = Await Task.Run(Function() GetStatementPackage)
            End If
            BindPackage()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFinancialStatements.ShowSelectedPackageAsync", Me, ex.Message, MessageBoxIcon.Hand, "")
        Finally
            SetBusy(False)
        End Try
    End Function

    Private Async Sub PeriodLookup_EditValueChanged(sender As Object, e As EventArgs) Handles PeriodLookup.EditValueChanged
        ' Handlers ignore changes made while _loading is set and do nothing when no period is
        ' selected.
        If _loading OrElse CurrentPeriodID() = 0 Then Return
        LoadSelectedPeriodHeader()
        ' A new period resets the issue list before the package is read.
        ReloadIssues(0)
        Await ShowSelectedPackageAsync()
    End Sub

    Private Async Sub IssueLookup_EditValueChanged(sender As Object, e As EventArgs) Handles IssueLookup.EditValueChanged
        If _loading OrElse CurrentPeriodID() = 0 Then Return
        Await ShowSelectedPackageAsync()
    End Sub

    Private Async Sub BranchLookup_EditValueChanged(sender As Object, e As EventArgs) Handles BranchLookup.EditValueChanged
        If _loading OrElse CurrentPeriodID() = 0 Then Return
        ' Choosing a single branch clears the issue under _loading so IssueLookup_EditValueChanged
        ' does not start a second load, and then a single load runs.
        If SingleBranchSelected() Then
            _loading = True
            Try
                IssueLookup.EditValue = Nothing
            Finally
                _loading = False
            End Try
        End If
        Await ShowSelectedPackageAsync()
    End Sub
#End Region
End Class
