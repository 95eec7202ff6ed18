' Handles the trial balance form's account and cost-center pickers, its keyboard shortcuts and
' closing, fixture binding, and two asynchronous actions: loading the balance and drilling into
' one account. A shared _generation counter ties each load or modal dialog to the state that
' started it. Closing the form or starting a load increments the counter, and a result whose
' captured generation no longer matches is dropped. _busy blocks the pickers, shortcuts and both
' actions while work runs. _stale marks the snapshot as out of date. _fixtureMode shows supplied
' rows without pickers, searching or logging.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports ZaldaTor.Core

Partial Public Class FrmMezanAlmoraja
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub TreeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeName.ButtonClick
        ' The Enabled check is needed because Picker_KeyDown calls this handler directly, not only
        ' through a real button click.
        If _busy OrElse Not TreeName.Enabled Then Exit Sub
        ' The Right-kind button clears the selection to ID 0 with level 0 and an empty name; any
        ' other button opens the search dialog.
        If e.Button.Kind = ButtonPredefines.Right Then
            TreeID.Text = "0" : TreeParentLevel.Text = "0" : TreeName.Text = "" : Exit Sub
        End If
        If _fixtureMode OrElse Not EnsureCurrentSession() Then Exit Sub

        ' The generation is captured before the modal dialog opens, so a pick made after the form
        ' closed or a load started is discarded.
        Dim generation = _generation
        Using Frm As New FrmSearchTree
            ' Only accounts that are some row's parent are listed, so leaf accounts cannot be
            ' picked. The parent label is the parent's "TreeNum-TreeName", or the account's own
            ' name when no parent row matches.
            Frm.SQLQuery = "SELECT *,ISNULL((SELECT TreeNum+'-'+TreeName FROM TblTree WHERE TreeID=a.TreeParentID),TreeName) " &
                           "TreeParentName FROM TblTree a WHERE TreeID IN (SELECT TreeParentID FROM TblTree)"
            Frm.ShowDialog(Me)
            If generation <> _generation OrElse Not EnsureCurrentSession() OrElse Frm.TreeID = 0 Then Exit Sub
            TreeID.Text = Frm.TreeID.ToString
            ' The stored level is one deeper than the picked account's level; picking an account
            ' at level 2 stores 3.
            TreeParentLevel.Text = (Frm.TreeLevel + 1).ToString
            TreeName.Text = Frm.TreeName
        End Using
    End Sub

    Private Sub TreeCostName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        ' _costLocked blocks both clearing and picking the cost center.
        If _busy OrElse _costLocked OrElse Not TreeCostName.Enabled Then Exit Sub
        If e.Button.Kind = ButtonPredefines.Right Then
            TreeCostID.Text = "0" : TreeCostName.Text = "" : Exit Sub
        End If
        If _fixtureMode OrElse Not EnsureCurrentSession() Then Exit Sub

        Dim generation = _generation
        Using Frm As New FrmTreeCost
            Frm.FormBorderStyle = FormBorderStyle.FixedToolWindow
            Frm.ShowDialog(Me)
            ' The lock is checked again after the dialog, so a lock set while the dialog was open
            ' still prevents the pick from being applied.
            If generation <> _generation OrElse _costLocked OrElse Not EnsureCurrentSession() OrElse Frm.ReturnedNo = 0 Then Exit Sub
            TreeCostID.Text = Frm.ReturnedNo.ToString
            TreeCostName.Text = Frm.ReturnedName
        End Using
    End Sub

    ''' <summary>
    ''' Up and Down always open the matching picker. Enter opens it only when the text is blank and
    ''' auto-select is off, that is in fixture mode, with no ProgDr, or when StopAutoSelectUnity is
    ''' 1.
    ''' </summary>
    Private Sub Picker_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName.KeyDown, TreeCostName.KeyDown
        If _busy Then Exit Sub
        Dim picker = DirectCast(sender, ComboBoxEdit)
        If Not picker.Enabled Then Exit Sub
        If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse
           (e.KeyCode = Keys.Enter AndAlso String.IsNullOrWhiteSpace(picker.Text) AndAlso
            (_fixtureMode OrElse ProgDr Is Nothing OrElse OBJ.ToDec(ProgDr("StopAutoSelectUnity"), Nothing) = 1)) Then
            ' A press of the picker's first button is synthesized. The two conditions are
            ' complementary, so exactly one handler runs.
            If sender Is TreeCostName Then TreeCostName_ButtonClick(sender, New ButtonPressedEventArgs(picker.Properties.Buttons(0)))
            If sender IsNot TreeCostName Then TreeName_ButtonClick(sender, New ButtonPressedEventArgs(picker.Properties.Buttons(0)))
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
            If sender Is TreeCostName AndAlso _costLocked Then
                e.SuppressKeyPress = True
            ElseIf sender Is TreeCostName Then
                TreeCostID.Text = "0" : TreeCostName.Text = ""
                e.SuppressKeyPress = True
            Else
                TreeID.Text = "0" : TreeParentLevel.Text = "0" : TreeName.Text = ""
                e.SuppressKeyPress = True
            End If
        End If
    End Sub

    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If _busy Then Exit Sub
        ' Ctrl+F acts only when the balance tab is already selected; it moves focus to the search
        ' box and suppresses the key.
        If e.Control AndAlso e.KeyCode = Keys.F AndAlso SearchText.Enabled AndAlso Tabs.SelectedTabPage Is BalanceTab Then
            Tabs.SelectedTabPage = BalanceTab : SearchText.Focus() : e.SuppressKeyPress = True
            Return
        End If
        Select Case e.KeyCode
            Case Keys.F11 : If BtnSearch.Enabled Then BtnSearch.PerformClick()
            Case Keys.F12 : If BtnPrint.Enabled Then BtnPrint.PerformClick()
            Case Keys.F1 : If BtnNew.Enabled Then BtnNew.PerformClick()
            ' Other keys leave the event untouched, so the focused control still receives them.
            Case Else : Exit Sub
        End Select
        e.SuppressKeyPress = True
    End Sub

    Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Incrementing the generation makes any load or detail call still in flight discard its
        ' result and leave _busy alone.
        _generation += 1
        _sessionTimer.Stop()
        ReleasePreview()
    End Sub

    Private Sub LogOperation(action As String, description As String)
        If _fixtureMode Then Exit Sub
        ' When no output is captured the scope text is empty, so the logged description ends in "
        ' | ".
        Dim output = CaptureTrialBalanceOutput(False)
        SetUserHistory(0, 0, action, description & " | " & If(output Is Nothing, "", output.ScopeText))
    End Sub

    Friend Sub BindTrialBalanceFixture(rows As DataTable, request As SilaTrialBalanceRequest, Optional costLocked As Boolean = False)
        ' _binding stays True while the request fields are written and is cleared before the
        ' snapshot is built.
        _fixtureMode = True : _binding = True
        FromDate.EditValue = request.FromDate : ToDate.EditValue = request.ToDate
        TreeID.Text = request.TreeID.ToString : TreeName.Text = request.TreeName
        TreeParentLevel.Text = request.ParentLevel.ToString
        TreeCostID.Text = request.TreeCostID.ToString : TreeCostName.Text = request.TreeCostName
        _costLocked = costLocked : _binding = False
        ' The snapshot is marked current and the fixed local connection string is recorded, so
        ' ApplyMode and the details action treat the fixture as a loaded balance.
        _snapshot = New SilaTrialBalanceSnapshot(rows, request, "Data Source=.;Initial Catalog=dbTelvaBex-demo;Integrated Security=True")
        _loadedConnectionString = "Data Source=.;Initial Catalog=dbTelvaBex-demo;Integrated Security=True"
        _stale = False
        ApplyMode()
    End Sub

    Private Async Sub BtnSearch_Click(sender As Object, e As EventArgs) Handles BtnSearch.Click
        If _busy OrElse _fixtureMode OrElse Not EnsureCurrentSession() OrElse
           Not GlobalVariables.FormAccess(CStr(Me.Tag), False) OrElse
           Not SilaPermissionEvaluator.CanExecuteLegacyField("BarMezanAlmoraja", True) Then Exit Sub
        ' Dates are compared without their time part, so equal dates give a valid one-day period.
        If FromDate.EditValue Is Nothing OrElse ToDate.EditValue Is Nothing OrElse FromDate.DateTime.Date > ToDate.DateTime.Date Then
            XtraMessageBox.Show("حدد فترة صحيحة للميزان.", "ميزان المراجعة") : Exit Sub
        End If

        ' The request, filters, connection, collapse flag and party axis are captured before any
        ' await. The background work and the commit therefore use the values from the moment of
        ' the click, even if the controls change while the load runs.
        Dim request = CaptureRequest()
        Dim filters = _shell.CaptureFilters()
        Dim connection = OBJ.SQLconn.ConnectionString
        Dim collapse As Boolean = _subLedgerCollapseAvailable AndAlso ChSubLedgerCollapse.Checked
        Dim partyAxis = SilaSubLedgerControlService.ChartMode()
        ' HARDEN-2025-05-07: bind the session cache key and a new generation to
        ' this load; a newer generation discards the result below.
        Dim sessionKey = VelratoSessionContext.Current.CacheKey
        _sessionKey = sessionKey
        _loadedConnectionString = connection
        _generation += 1
        Dim generation = _generation
        ' The old snapshot is marked stale and its preview released before loading, so a failed or
        ' discarded load never leaves it looking current.
        _busy = True : _stale = True : ReleasePreview() : UpdateActionState()
        _scopeLabel.Text = "جارٍ تحميل ميزان المراجعة…"
        Try
            Dim byParty As Boolean = ChSubLedgerByParty.Checked AndAlso VelratoPartyLinkService.Active()
            Dim source = VelratoDocumentClassificationRuntime.DisplaySource(connection)
            ' The query runs on a thread-pool thread, and the UI thread resumes only to check
            ' whether the result is still wanted.
            Dim rows As DataTable = Await Task.Run(Function() SilaTrialBalanceDataService.LoadScoped(source, request.FromDate, request.ToDate,
                                          request.TreeID, request.ParentLevel, request.TreeCostID,
                                          request.ProjectID, request.BranchID, request.MainBranchID))
            ' Q-LEDGER-01: عند طيّ الأستاذ المساعد تتحوّل الصفوف إلى إجماليات
            ' داخل حساب المراقبة، بحسب الطرف أو بحسب الحساب. ChartMode يختار المحور.
            If collapse Then
                ' The party choice matters only when collapsing; it also requires the party link
                ' service to be active at click time.
                If byParty Then
                    rows = Await Task.Run(Function() SilaSubLedgerReportService.CollapseByParty(
                        rows, connection, SilaSubLedgerControlService.LoadControls(connection), partyAxis))
                Else
                    rows = Await Task.Run(Function() SilaSubLedgerReportService.CollapseTrialBalance(
                        rows, connection, SilaSubLedgerControlService.LoadControls(connection), partyAxis))
                End If
            End If
            ' HARDEN-2025-05-07 (Q-SCOPE): discard the result if the form was closed,
            ' a newer load started, or the session changed while it was running —
            ' never cache or render stale rows.
            If IsDisposed OrElse Disposing OrElse generation <> _generation Then Exit Try
            ' A session change during the load discards the rows without touching _busy, which the
            ' Finally block still releases for this generation.
            If Not EnsureCurrentSession() Then Exit Try
            _snapshot = New SilaTrialBalanceSnapshot(rows, request, connection)
            _sessionKey = sessionKey
            _loadedConnectionString = connection
            ' Search text, leaf filter, grid filter and the full-scope check are reset under
            ' _binding, so the new rows are shown unfiltered.
            _stale = False : _binding = True
            Tabs.SelectedTabPage = BalanceTab
            SearchText.Text = "" : _leafFilter = "" : _leafFilterDescription = ""
            GridView1.ActiveFilter.Clear() : ChFullLoadedScope.Checked = False
            _binding = False : ApplyMode()
            ' Filters are committed and the load is logged only after a successful render, so a
            ' failed or discarded load commits nothing.
            _shell.CommitApplied(filters) : LogOperation("عرض ميزان مراجعة", "تحميل وعرض الميزان")
        Catch ex As Exception
            ' Errors from a load that has been superseded, or whose form has been disposed, are
            ' dropped silently.
            If Not IsDisposed AndAlso generation = _generation Then
                _stale = True
                _scopeLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(
                    ex, "FrmMezanAlmoraja.BtnSearch_Click", "تعذر تحميل النتيجة. البيانات السابقة تحتاج إلى تحديث. " & ex.Message)
            End If
        Finally
            ' Only the owning generation clears _busy. If the generation moved on, the busy state
            ' belongs to the newer load or to the closing form.
            If Not IsDisposed AndAlso generation = _generation Then _busy = False : UpdateActionState()
        End Try
    End Sub

    Private Async Sub BtnDetails_Click(sender As Object, e As EventArgs) Handles BtnDetails.Click
        ' Details need a snapshot that is current and not stale; fixture mode skips only the
        ' permission check.
        If _busy OrElse _stale OrElse _snapshot Is Nothing OrElse Not EnsureCurrentSession() Then Exit Sub
        If Not _fixtureMode AndAlso Not SilaPermissionEvaluator.CanExecuteLegacyField("BarTreeHaraka", True) Then
            XtraMessageBox.Show("ليس لديك صلاحية عرض تفاصيل حركة الحساب.", "ميزان المراجعة")
            Exit Sub
        End If
        ' Grouped mode rows and negative row handles, such as group rows or no focus, do not
        ' identify a single account.
        If CurrentMode() = VelratoTrialBalanceDisplayMode.Grouped OrElse GridView1.FocusedRowHandle < 0 Then Exit Sub
        Dim focused = GridView1.GetFocusedDataRow()
        If focused Is Nothing Then Exit Sub
        ' Q-LEDGER-01: a collapsed party row in the leaf grid is a
        ' subtotal, never a transaction account — point to the sub-ledger
        ' report instead of the GL-of-leaf that could not represent it.
        If SilaSubLedgerReportService.IsCollapsedRow(focused) Then
            XtraMessageBox.Show("هذا سطر إجمالي للحسابات التحليلية في الأستاذ المساعد. افتح «دفتر الأستاذ المساعد» لتفاصيلها، أو ألغِ «طي الأستاذ المساعد».",
                                "ميزان المراجعة")
            Exit Sub
        End If
        Dim accountID = CLng(focused("TreeID"))
        Dim request = _snapshot.Request
        Dim connection = _loadedConnectionString
        Dim generation = _generation
        ' The focused row's totals are read before the await, so the comparison uses the balance
        ' as it was loaded.
        Dim expectedDebit = CDec(focused("ma"))
        Dim expectedCredit = CDec(focused("da"))
        Dim dialog As FrmTrialBalanceAccountDetails = Nothing
        _busy = True : UpdateActionState()
        Try
            Dim source = VelratoDocumentClassificationRuntime.DisplaySource(connection)
            Dim details As DataTable = Await Task.Run(Function() SilaTrialBalanceDataService.LoadAccountDetails(accountID, request, source))
            If IsDisposed OrElse generation <> _generation OrElse Not EnsureCurrentSession() Then Exit Try
            ' HARDEN-2025-05-07: live-GL guard. The user can post a voucher between
            ' the trial balance load and the drill-down; if the live totals no longer
            ' match the snapped row, the balance is marked stale and the dialog is told.
            Dim detailDebitTotal = If(details.Rows.Count = 0, 0D, CDec(details.Compute("SUM(ma)", "")))
            Dim detailCreditTotal = If(details.Rows.Count = 0, 0D, CDec(details.Compute("SUM(da)", "")))
            Dim totalsMatch = detailDebitTotal = expectedDebit AndAlso detailCreditTotal = expectedCredit
            If Not totalsMatch Then
                _stale = True : ReleasePreview()
                _scopeLabel.Text = "تغيرت حركة الحساب منذ تحميل الميزان. أعد عرض الميزان."
            End If
            ' The dialog is still shown on a mismatch; totalsMatch tells it that its totals differ
            ' from the balance row.
            Using detailsForm As New FrmTrialBalanceAccountDetails
                dialog = detailsForm
                ' _detailsDialog points at the open dialog until the Finally block clears it, but
                ' only if it still refers to this call's dialog.
                _detailsDialog = detailsForm
                detailsForm.BindDetails(details, request, CStr(focused("TreeName")), detailDebitTotal, detailCreditTotal, totalsMatch)
                LogOperation("تفاصيل ميزان مراجعة", "عرض حركة الحساب " & accountID)
                detailsForm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            ' Failures are reported only while this call still owns the current generation.
            If Not IsDisposed AndAlso generation = _generation Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity(
                    "تعذر عرض تفاصيل الحساب. أعد المحاولة.",
                    ex, "FrmMezanAlmoraja.OpenAccountDetails", Me, ex.Message, Windows.Forms.MessageBoxIcon.Error, "")
            End If
        Finally
            ' Release the dialog handle and the busy gate only for the state this
            ' call owns; a newer generation keeps its own.
            If Object.ReferenceEquals(_detailsDialog, dialog) Then _detailsDialog = Nothing
            ' If the form closed while the dialog was open, the generation no longer matches and
            ' _busy is not reset.
            If Not IsDisposed AndAlso generation = _generation Then
                _busy = False : UpdateActionState()
            End If
        End Try
    End Sub

End Class
