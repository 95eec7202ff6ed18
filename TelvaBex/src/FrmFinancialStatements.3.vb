' Builds the branch scope, period and issue choices for the financial statements form and shows
' the state when statements cannot be read. LoadBranchPicker resets and then fills the shared
' branch fields (_forcedBranchID, _forcedBranchName, _branchPickerActive, _scopeFailure).
' CurrentBranchSelection, SingleBranchSelected and CurrentBranchName read those fields back, with
' a forced branch always taking precedence over the picker. FindInitialPeriod picks a PeriodID
' from _periods. CurrentPeriodRow resolves the lookup's value to its row, which
' LoadSelectedPeriodHeader and ReloadIssues use to fill the header and the issue list.
' BindUnavailable clears every grid and explains the failure.
Imports System.Data.SqlClient
Imports System.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmFinancialStatements
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' FindInitialPeriod uses these only when both are set, and compares only their date parts with
    ''' each period's FromDate and ToDate.
    ''' </summary>
    Public Property InitialFromDate As Date?
    Public Property InitialToDate As Date?

    ''' <summary>
    ''' Creates the shell binder once, on first need; later calls reuse the same instance, so
    ''' ProcessCmdKey can call this before any other setup has run.
    ''' </summary>
    Private Sub EnsureReportShell()
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, ReportFilterLayout, BtnShow, PanelActions, Nothing, Nothing, Nothing, Nothing)
            _shell.CommitOnBind(GridPosition)
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        EnsureReportShell()
        ' The shell gets the first chance at each command key; returning True stops the base form
        ' from also processing a key it has handled.
        If _shell.HandleCommandKey(keyData, Me.ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Clearing each column set first keeps repeated calls from adding duplicate columns.
    ''' </summary>
    Private Sub ConfigureLookupColumns()
        PeriodLookup.Properties.Columns.Clear()
        PeriodLookup.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("PeriodName", "الفترة", 140))
        PeriodLookup.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("FromDate", "من", 90, DevExpress.Utils.FormatType.DateTime, "yyyy-MM-dd", True, DevExpress.Utils.HorzAlignment.Center))
        PeriodLookup.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ToDate", "إلى", 90, DevExpress.Utils.FormatType.DateTime, "yyyy-MM-dd", True, DevExpress.Utils.HorzAlignment.Center))

        IssueLookup.Properties.Columns.Clear()
        IssueLookup.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("VersionNo", "النسخة", 60))
        IssueLookup.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("StatusName", "الحالة", 110))
        IssueLookup.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("PreparedDate", "تاريخ الحفظ", 120))

        BranchLookup.Properties.Columns.Clear()
        BranchLookup.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("BranchName", "الفرع", 120))
    End Sub

    Private Sub LoadBranchPicker()
        ' Every early Return below leaves these reset values, so a failed or disabled check ends
        ' with the picker hidden and no forced branch.
        _branchPickerActive = False
        _forcedBranchID = 0
        _forcedBranchName = ""
        _scopeFailure = Nothing
        ReportLayoutBranchLookup.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never

        Dim canSeeAll As Boolean = SilaBranchSession.CanSeeAllBranches()
        Dim connectionString As String = Nothing
        ' When the connection string cannot be resolved, a user who can see all branches gets no
        ' failure and no picker, while any other user gets an Unavailable scope failure.
        Try
            connectionString = VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing)
        Catch
            If Not canSeeAll Then
                _scopeFailure = BranchScopeClosed(SilaFinancialReadState.Unavailable, "BRANCH_SCOPE_UNAVAILABLE", "تعذر تحديد قاعدة بيانات الشركة لتحديد نطاق الفروع للقوائم المالية.")
            End If
            Return
        End Try

        Dim enabled As Boolean
        Try
            ' Same rule as above for the feature check; if the feature is simply off, the method
            ' ends after this block with no failure and the picker hidden.
            enabled = SilaBranchSession.FeatureEnabledStrict()
        Catch
            If Not canSeeAll Then
                _scopeFailure = BranchScopeClosed(SilaFinancialReadState.Unavailable, "BRANCH_SCOPE_UNAVAILABLE", "تعذر التحقق من تفعيل الفروع، فلا يمكن إثبات نطاق قوائمك المالية.")
            End If
            Return
        End Try

        If enabled Then
            Dim allowed As DataTable = Nothing
            Try
                allowed = SilaBranchSession.AvailableBranches(connectionString)
            Catch
                ' A read error becomes Nothing, which maps to Unavailable below, while an empty
                ' table maps to Denied, so the two causes give different reason codes and
                ' messages.
                allowed = Nothing
            End Try

            If allowed Is Nothing OrElse allowed.Rows.Count = 0 Then
                If Not canSeeAll Then
                    _scopeFailure = BranchScopeClosed(If(allowed Is Nothing, SilaFinancialReadState.Unavailable, SilaFinancialReadState.Denied),
                                                      If(allowed Is Nothing, "BRANCH_SCOPE_UNAVAILABLE", "BRANCH_SCOPE_DENIED"),
                                                      If(allowed Is Nothing,
                                                         "تعذر قراءة الفروع المسموحة لك، فلا يمكن عرض قوائم الشركة كلها.",
                                                         "لا توجد فروع مسموحة لك في القوائم المالية. راجع فروع المستخدم الخاص بك."))
                End If
                Return
            End If

            ' With exactly one allowed branch no picker is shown: a restricted user is pinned to
            ' it, while an all-branches user keeps _forcedBranchID = 0, which
            ' CurrentBranchSelection reads as no single branch.
            If allowed.Rows.Count = 1 Then
                If Not canSeeAll Then
                    _forcedBranchID = TelvaBexModule.OBJ.ToDec(allowed.Rows(0)("BranchID"), Nothing)
                    _forcedBranchName = Convert.ToString(allowed.Rows(0)("BranchName"))
                End If
                Return
            End If

            ' Clone copies only the schema. For all-branches users a synthetic row with BranchID 0
            ' goes first, and non-nullable String, Boolean, Long and Integer columns get defaults
            ' so Rows.Add accepts the row.
            Dim model As DataTable = allowed.Clone()
            If canSeeAll Then
                Dim allRow As DataRow = model.NewRow()
                For Each column As DataColumn In model.Columns
                    If column.ColumnName = "BranchID" Then
                        allRow(column) = 0L
                    ElseIf column.ColumnName = "BranchName" Then
                        allRow(column) = "كل الفروع"
                    ElseIf Not column.AllowDBNull Then
                        If column.DataType Is GetType(String) Then
                            allRow(column) = ""
                        ElseIf column.DataType Is GetType(Boolean) Then
                            allRow(column) = False
                        ElseIf column.DataType Is GetType(Long) OrElse column.DataType Is GetType(Integer) Then
                            allRow(column) = 0
                        End If
                    End If
                Next
                model.Rows.Add(allRow)
            End If
            For Each allowedRow As DataRow In allowed.Rows
                model.ImportRow(allowedRow)
            Next

            BranchLookup.Properties.DataSource = model
            BranchLookup.Properties.DisplayMember = "BranchName"
            BranchLookup.Properties.ValueMember = "BranchID"
            BranchLookup.Properties.NullText = ""

            ' The default 0 selects the synthetic all-branches row; a restricted user instead gets
            ' their session branch if it is in the list, e.g. session branch 7 absent from the
            ' list gives the first row.
            Dim preferred As Object = 0L
            If Not canSeeAll Then
                Dim currentBranchID As Long = TelvaBexModule.OBJ.ToDec(TelvaBexModule.CurrentBranchID, Nothing)
                Dim branchMatch() As DataRow = model.Select("BranchID=" & currentBranchID.ToString(Globalization.CultureInfo.InvariantCulture))
                preferred = If(branchMatch.Length > 0, branchMatch(0)("BranchID"), model.Rows(0)("BranchID"))
            End If
            ' _loading is raised only while EditValue is assigned and is reset in Finally even if
            ' the assignment throws.
            _loading = True
            Try
                BranchLookup.EditValue = preferred
            Finally
                _loading = False
            End Try
            _branchPickerActive = True
            ReportLayoutBranchLookup.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
        End If
    End Sub

    ''' <summary>
    ''' Wraps a closed scope as a result with an empty scope label and no payload, for storing in
    ''' _scopeFailure.
    ''' </summary>
    Private Shared Function BranchScopeClosed(state As SilaFinancialReadState, reasonCode As String, message As String) As SilaFinancialScopedReadResult
        Return New SilaFinancialScopedReadResult(state, reasonCode, message, "", Nothing)
    End Function

    ''' <summary>
    ''' The forced branch wins; otherwise the picker value is used, where 0 is the all-branches row.
    ''' </summary>
    Private Function CurrentBranchSelection() As Long
        Dim selected As Long
        If _forcedBranchID > 0 Then
            selected = _forcedBranchID
        Else
            selected = TelvaBexModule.OBJ.ToDec(BranchLookup.EditValue, Nothing)
        End If

        Return selected
    End Function

    ''' <summary>
    ''' False when the picker shows all branches (value 0) or is inactive; True for a forced branch
    ''' or a positive picker choice.
    ''' </summary>
    Private Function SingleBranchSelected() As Boolean
        If _forcedBranchID > 0 Then Return True

        Return _branchPickerActive AndAlso CurrentBranchSelection() > 0
    End Function

    ''' <summary>
    ''' Returns an empty string when the picker has no DataTable source or the selected id has no
    ''' row in it.
    ''' </summary>
    Private Function CurrentBranchName() As String
        Dim selected As Long
        Dim source As DataTable

        If _forcedBranchID > 0 Then Return _forcedBranchName

        source = TryCast(BranchLookup.Properties.DataSource, DataTable)
        If source Is Nothing Then Return ""

        selected = CurrentBranchSelection()
        Dim matches() As DataRow = source.Select("BranchID=" & selected.ToString(Globalization.CultureInfo.InvariantCulture))
        If matches.Length = 0 Then Return ""

        Return Convert.ToString(matches(0)("BranchName"))
    End Function
    ''' <summary>
    ''' Order of choice: exact date match with the initial dates, then a period containing today,
    ''' then the past period ending latest, then the first row; 0 only when there are no periods.
    ''' </summary>
    Private Function FindInitialPeriod() As Long
        If _periods Is Nothing OrElse _periods.Rows.Count = 0 Then Return 0

        'تحقق مما إذا تم تمرير فترة محددة مسبقًا للتقرير
        If InitialFromDate IsNot Nothing AndAlso InitialToDate IsNot Nothing Then
            For Each row As DataRow In _periods.Rows
                If CDate(row("FromDate")).Date = InitialFromDate.Value.Date AndAlso
               CDate(row("ToDate")).Date = InitialToDate.Value.Date Then
                    Return Convert.ToInt64(row("PeriodID"))
                End If
            Next
        End If

        'إذا لم يتم تمرير فترة معينة، اختر الأنسب (التي تحتوي على اليوم أو الأقرب)

        Dim today = Date.Today
        Dim contains As DataRow = Nothing
        Dim latestPast As DataRow = Nothing

        For Each row As DataRow In _periods.Rows
            Dim periodFrom = CDate(row("FromDate")).Date
            Dim periodTo = CDate(row("ToDate")).Date

            If periodFrom <= today AndAlso today <= periodTo Then
                ' Among periods containing today the longest span wins, e.g. on 15 March a
                ' January–December period beats a March-only one; on equal length the strict
                ' comparison keeps the earlier row.
                If contains Is Nothing OrElse (periodTo - periodFrom > CDate(contains("ToDate")).Date - CDate(contains("FromDate")).Date) Then
                    contains = row
                End If
            ElseIf periodTo < today Then
                ' Periods that start after today are never chosen here, so if every period is in
                ' the future the first row is returned.
                If latestPast Is Nothing OrElse periodTo > CDate(latestPast("ToDate")).Date Then
                    latestPast = row
                End If
            End If
        Next

        If contains IsNot Nothing Then Return Convert.ToInt64(contains("PeriodID"))
        If latestPast IsNot Nothing Then Return Convert.ToInt64(latestPast("PeriodID"))
        Return Convert.ToInt64(_periods.Rows(0)("PeriodID"))
    End Function
    Private Function CurrentPeriodID() As Long
        Return Convert.ToInt64(TelvaBexModule.OBJ.ToDec(PeriodLookup.EditValue, Nothing))
    End Function

    Private Function CurrentIssueID() As Long
        Return Convert.ToInt64(TelvaBexModule.OBJ.ToDec(IssueLookup.EditValue, Nothing))
    End Function

    Private Function CurrentPeriodRow() As DataRow
        If _periods Is Nothing Then Return Nothing

        ' The filter is built from the numeric id; no match yields Nothing, which the header
        ' treats as an empty selection.
        Dim rows() As DataRow = _periods.Select("PeriodID=" & CurrentPeriodID().ToString)
        If rows.Length = 0 Then Return Nothing

        Return rows(0)
    End Function

    Private Sub LoadSelectedPeriodHeader()
        Dim row As DataRow = CurrentPeriodRow()

        ' With no period row the dates and profile caption are cleared, and DisplayScaleName keeps
        ' its previous index.
        If row Is Nothing Then
            FromDate.EditValue = Nothing
            ToDate.EditValue = Nothing
            ProfileName.Text = ""
            Return
        End If

        FromDate.EditValue = CDate(row("FromDate"))
        ToDate.EditValue = CDate(row("ToDate"))
        ProfileName.Text = VelratoFinancialStatementsSchemaService.ProfileCaption(CType(Convert.ToInt32(row("FrameworkCode")), SilaFinancialReportingProfile))
        ' Index 1 is chosen when DisplayScale is 1000 or more, e.g. 1000 gives 1 and 1 gives 0.
        DisplayScaleName.SelectedIndex = If(Decimal.Compare(Convert.ToDecimal(row("DisplayScale")), 1000D) >= 0, 1, 0)
    End Sub

    Private Sub ReloadIssues(Optional selectIssueID As Long = 0)
        Dim periodID As Long = CurrentPeriodID()
        ' With no period selected the issue lookup is left untouched.
        If periodID = 0 Then Return

        Dim issues As DataTable = SilaFinancialStatementsService.LoadIssues(periodID)
        ' Adds a computed expression column joining VersionNo and StatusName for display; the
        ' Contains check keeps it from being added twice to the same table.
        If issues IsNot Nothing AndAlso Not issues.Columns.Contains("IssueDisplay") Then
            issues.Columns.Add("IssueDisplay", GetType(String), "'نسخة ' + Convert(VersionNo, 'System.String') + ' - ' + StatusName")
        End If
        IssueLookup.Properties.DataSource = issues
        IssueLookup.Properties.DisplayMember = "IssueDisplay"
        IssueLookup.Properties.ValueMember = "IssueID"

        ' A nonzero selectIssueID reselects that issue after reload; 0 clears the selection.
        If selectIssueID <> 0 Then
            IssueLookup.EditValue = selectIssueID
        Else
            IssueLookup.EditValue = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Clears the current package and all six grids, so no figures from an earlier read stay
    ''' visible beside the failure message.
    ''' </summary>
    Private Sub BindUnavailable(read As SilaFinancialScopedReadResult)
        _currentPackage = Nothing
        GridPosition.DataSource = Nothing
        GridPerformance.DataSource = Nothing
        GridEquity.DataSource = Nothing
        GridCash.DataSource = Nothing
        GridNotes.DataSource = Nothing
        GridDiagnostics.DataSource = Nothing
        ' Falls back to the locally resolved branch name when the result has no scope label; the
        ' label shows only when a single branch is selected.
        ScopeLabel.Text = If(String.IsNullOrWhiteSpace(read.ScopeLabel), CurrentBranchName(), read.ScopeLabel)
        ScopeLabel.Visible = SingleBranchSelected()
        ' The prefix distinguishes Denied from every other state, and the result's own message is
        ' appended after it.
        StatusLabel.Text = If(read.State = SilaFinancialReadState.Denied,
                              "لا تصريح لعرض قوائم هذا الفرع - ",
                              "القوائم غير متاحة لهذا الفرع - ") & read.Message
        VelratoWorkspaceThemeHelper.ApplySemanticForeground(StatusLabel, Color.Maroon)
        UpdateButtons()
    End Sub

End Class
