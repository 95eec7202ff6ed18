''' <summary>
''' Popup list of current invoice approval problems: a write that did not reach "approved"
''' (reported by the write-observation ledger) merged with failed receipt printing. Each
''' entry leads back to its invoice exactly like any other screen, and is only removed by
''' the cashier after review — a failure never clears itself.
''' </summary>
Public Class FrmApprovalAlert

    ''' <summary>
    ''' Row-kind tags stored both in the grid's hidden RowKind column and in
    ''' ApprovalAlertRow.RowKind; FocusedAlertRow and UpdateCommandState branch on these exact
    ''' strings, so the values must stay distinct.
    ''' </summary>
    Private Const RowKindFailed As String = "Failed"
    Private Const RowKindPrint As String = "Print"

    Private Const RowKindLeftover As String = "Leftover"

    ''' <summary>
    ''' Single shared alert window: ShowAlert recreates it only when it is Nothing or disposed, and
    ''' Esc merely hides it, so one instance normally serves the whole session.
    ''' </summary>
    Private Shared _instance As FrmApprovalAlert
    ''' <summary>
    ''' Ensures the ledger Changed handler is attached once per process, even if the window is
    ''' disposed and recreated; the handler is shared and reads _instance at call time.
    ''' </summary>
    Private Shared _changedHooked As Boolean

    ' Receipt-print failures are NOT recorded in the invoice write ledger (that records
    ' whether the save itself succeeded or failed, and a print failure arrives AFTER a
    ' successful save). They are merged into the SAME alarm here, explicitly — never
    ' conflated by the naming: a failed WRITE invokes the alarm only through the ledger,
    ' and these print failures reach the alarm only through the Report* methods below.
    Private Shared ReadOnly ExtraGate As New Object
    ''' <summary>
    ''' In-memory print and leftover alerts, read and written only under ExtraGate; nothing here
    ''' persists them, so they last for the running process only.
    ''' </summary>
    Private Shared ReadOnly ExtraRows As New List(Of ApprovalAlertRow)

    ''' <summary>
    ''' Set while BtnPrintAgain_Click awaits a receipt retry; it blocks a second click and keeps
    ''' BtnPrintAgain disabled through UpdateCommandState.
    ''' </summary>
    Private _retryingReceipt As Boolean

    ''' <summary>
    ''' Ensure-alert for a receipt (cashier print) failure. Idempotent, so the print flow may
    ''' invoke it from every screen on each failed attempt.
    ''' </summary>
    Friend Shared Sub ReportPrintFailure(ByVal fatoraId As Long, ByVal sheet As Long,
                                         ByVal bookType As Long,
                                         ByVal documentNo As String,
                                         ByVal screenTitle As String)
        ' No company source is passed, so the row is keyed with an empty source: a repeat report
        ' returns early in AddExtraRow without changing the reason, and the row shows under any
        ' company.
        AddExtraRow(RowKindPrint, fatoraId, sheet, bookType, documentNo, screenTitle,
                    "تعذرت طباعة الفاتورة رقم " & documentNo & "؛ افتحها واطبعها.", Nothing, "", False, "")
    End Sub

    ''' <summary>
    ''' Cashier print with alert ownership: successful close owns receipt recovery,
    ''' later openings only attempt receipt recovery, and a failed receipt remains visible.
    ''' </summary>
    Friend Shared Sub ReportCashierPrintFailure(ByVal fatoraId As Long, ByVal sheet As Long,
                                                ByVal bookType As Long,
                                                ByVal documentNo As String,
                                                ByVal screenTitle As String,
                                                ByVal source As String,
                                                ByVal receiptFailure As String,
                                                ByVal otherFailure As String)
        ' Without a company source the report is dropped, since the source is what separates these
        ' rows from the unsourced ones written by ReportPrintFailure.
        If String.IsNullOrWhiteSpace(source) Then Return
        ' Example: receiptFailure "A" with otherFailure "" gives reason "A" and RetryReceipt True;
        ' receiptFailure "" with otherFailure "B" gives "B" and RetryReceipt False, so Print Again
        ' only reopens the invoice.
        Dim combined = (receiptFailure & " " & otherFailure).Trim()
        AddExtraRow(RowKindPrint, fatoraId, sheet, bookType, documentNo, screenTitle,
                    combined, Nothing, source, receiptFailure <> "", otherFailure)
    End Sub

    ''' <summary>
    ''' After a successful receipt retry, clears the receipt part of the matching sourced print row,
    ''' leaving any other print failure visible.
    ''' </summary>
    Friend Shared Sub CompleteCashierReceiptRetry(ByVal fatoraId As Long,
                                                  ByVal sheet As Long,
                                                  ByVal source As String)
        SyncLock ExtraGate
            Dim row = ExtraRows.Find(
                Function(r) r.RowKind = RowKindPrint AndAlso
                            r.CompanySource = source AndAlso
                            r.FatoraID = fatoraId AndAlso r.Sheet = sheet)
            ' No matching row, or a row not waiting on a receipt retry, means nothing changes and
            ' no refresh happens.
            If row Is Nothing OrElse Not row.RetryReceipt Then Return
            ' With no other failure the whole alert goes; otherwise the row stays, no longer
            ' retryable, with its text narrowed to the remaining failure.
            If row.OtherPrintFailure = "" Then
                ExtraRows.Remove(row)
            Else
                row.RetryReceipt = False
                row.Reason = row.OtherPrintFailure
            End If
        End SyncLock
        ' Refresh runs after the lock is released; it redraws only a visible window, and
        ' RefreshRows hides it if the list became empty.
        OnLedgerChanged()
    End Sub

    Private Shared Function CurrentCompanySource() As String
        Return If(OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing,
                        "", OBJ.SQLconn.ConnectionString)
    End Function

    ''' <summary>
    ''' Rows with an empty source are shown and actionable under whatever company is open; sourced
    ''' rows must equal the current connection string exactly, case included.
    ''' </summary>
    Private Shared Function IsCurrentCompany(ByVal row As ApprovalAlertRow) As Boolean
        Return row.CompanySource = "" OrElse
                 String.Equals(row.CompanySource,
                                CurrentCompanySource(), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Ensure-alert for drafts left unfinished by an abnormal program exit. Idempotent, so
    ''' it is re-invoked on every startup until each leftover is opened (and done normally).
    ''' </summary>
    Friend Shared Sub ReportLeftoverDrafts(ByVal leftovers As IList(Of SilaInvoiceApprovalLeftover))
        ' Each leftover yields at most one alert per invoice and sheet, since AddExtraRow ignores
        ' unsourced duplicates; the leftover object is kept so acknowledging can delete its trace.
        For Each leftover In leftovers
            ' A blank DocumentNo is replaced by the invoice id formatted invariant, e.g. id 1234
            ' gives "1234" in both the document column and the message.
            AddExtraRow(RowKindLeftover, leftover.FatoraID, leftover.Sheet, leftover.BookType,
                        If(leftover.DocumentNo.Trim() = "", leftover.FatoraID.ToString(
                              System.Globalization.CultureInfo.InvariantCulture), leftover.DocumentNo),
                        leftover.ScreenTitle,
                        "لم يكتمل اعتماد الفاتورة رقم " & If(leftover.DocumentNo.Trim() = "",
                            leftover.FatoraID.ToString(System.Globalization.CultureInfo.InvariantCulture),
                            leftover.DocumentNo) & " بسبب إغلاق البرنامج. افتحها واعتمدها.",
                        leftover, "", False, "")
        Next
    End Sub

    ''' <summary>
    ''' Shared insert-or-merge for extra alerts; identity is kind, invoice id, sheet and company
    ''' source, while BookType and DocumentNo are not part of the key.
    ''' </summary>
    Private Shared Sub AddExtraRow(ByVal kind As String, ByVal fatoraId As Long, ByVal sheet As Long,
                                   ByVal bookType As Long, ByVal documentNo As String,
                                   ByVal screenTitle As String, ByVal reason As String,
                                   ByVal leftover As SilaInvoiceApprovalLeftover,
                                   Optional ByVal source As String = "",
                                   Optional ByVal retryReceipt As Boolean = False,
                                   Optional ByVal otherPrintFailure As String = "")
        SyncLock ExtraGate
            For Each existing In ExtraRows
                If existing.RowKind = kind AndAlso existing.FatoraID = fatoraId AndAlso
                   existing.Sheet = sheet AndAlso existing.CompanySource = source Then
                    ' Unsourced alerts are first-report-wins: later duplicates are ignored
                    ' entirely, with no refresh and no window shown.
                    If source = "" Then Return
                    ' Merging sourced print rows: with no new other failure the stored one is
                    ' appended, e.g. new reason "R" and stored "X" give "R X"; a new other failure
                    ' replaces the stored one.
                    If otherPrintFailure = "" Then _
                        reason = (reason & " " & existing.OtherPrintFailure).Trim()
                    If otherPrintFailure <> "" Then existing.OtherPrintFailure = otherPrintFailure
                    existing.Reason = reason
                    ' Receipt-retry eligibility is sticky: a later report cannot turn it off; only
                    ' CompleteCashierReceiptRetry clears it.
                    existing.RetryReceipt = existing.RetryReceipt OrElse retryReceipt
                    ' A merge refreshes only an already visible window and never reopens a hidden
                    ' one, unlike a new row, which goes through ShowAlert.
                    OnLedgerChanged()
                    Return
                End If
            Next
            ExtraRows.Add(New ApprovalAlertRow With {
                .RowKind = kind, .FatoraID = fatoraId, .Sheet = sheet,
                .BookType = bookType, .DocumentNo = documentNo,
                .ScreenTitle = screenTitle, .Reason = reason,
                .AlertTime = Date.Now.ToString("HH:mm:ss", System.Globalization.CultureInfo.CurrentCulture),
                .TracePath = If(leftover Is Nothing, String.Empty, leftover.TracePath),
                .CompanySource = source, .RetryReceipt = retryReceipt,
                .OtherPrintFailure = otherPrintFailure,
                .Leftover = leftover})
        End SyncLock
        ' Called outside the lock with playSound False, so a new extra row raises the window
        ' silently; within this class only ShowFailureAlert passes True.
        ShowAlert(False)
    End Sub

    ''' <summary>
    ''' One alert. Extra kinds live in ExtraRows and are matched by reference on acknowledge; for
    ''' failed writes FocusedAlertRow builds a temporary one around the ledger entry.
    ''' </summary>
    Private Class ApprovalAlertRow
        Public RowKind As String
        Public FatoraID As Long
        Public Sheet As Long
        Public BookType As Long
        Public DocumentNo As String = ""
        Public ScreenTitle As String = ""
        Public Reason As String = ""
        Public AlertTime As String = ""
        Public TracePath As String = ""

        ''' <summary>
        ''' Empty for unsourced print and leftover alerts, a connection string for cashier print
        ''' alerts.
        ''' </summary>
        Public CompanySource As String = ""
        ''' <summary>
        ''' True while a receipt reprint could clear the alert; BtnPrintAgain_Click attempts a
        ''' reprint only for rows with this set.
        ''' </summary>
        Public RetryReceipt As Boolean
        ''' <summary>
        ''' The non-receipt part of a cashier print failure, kept apart so the reason can be rebuilt
        ''' after a receipt retry.
        ''' </summary>
        Public OtherPrintFailure As String = ""

        Public Entry As SilaInvoiceApprovalEntry
        Public Leftover As SilaInvoiceApprovalLeftover
    End Class

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Shared Sub ShowFailureAlert()
        ShowAlert(True)
    End Sub

    ''' <summary>
    ''' Ensure-alert: shows the list and, on the first failure, plays a short sound.
    ''' Idempotent — repeated failures while it is open only refresh the list.
    ''' </summary>
    Friend Shared Sub ShowAlert(ByVal playSound As Boolean)
        ' With no open forms the call does nothing; a later call creates and shows the window.
        If Application.OpenForms.Count = 0 Then Return
        Try
            If _instance Is Nothing OrElse _instance.IsDisposed Then
                _instance = New FrmApprovalAlert()
                HookLedgerChanged()
            End If
            If _instance.WindowState = FormWindowState.Minimized Then _
                _instance.WindowState = FormWindowState.Normal
            _instance.RefreshRows()
            If Not _instance.Visible Then
                ' Centering and ownership use the active form only when the window is not yet
                ' visible; a visible window keeps its position.
                VelratoFormPlacement.CenterOnOwner(_instance, Form.ActiveForm, False)
                _instance.Show(If(Form.ActiveForm Is Nothing OrElse Form.ActiveForm.IsDisposed,
                                  Nothing, CType(Form.ActiveForm, IWin32Window)))
            End If
            _instance.Activate()
            If playSound Then Media.SystemSounds.Hand.Play()
        Catch ex As Exception
            ' Errors while showing are captured and swallowed so callers reporting a failure
            ' receive no further exception.
            VelratoFailureDiagnostics.Capture(ex, "FrmApprovalAlert.ShowAlert", "", Nothing)
        End Try
    End Sub

    Private Shared Sub HookLedgerChanged()
        If _changedHooked Then Return
        _changedHooked = True
        AddHandler VelratoInvoiceApprovalLedger.Changed, AddressOf OnLedgerChanged
    End Sub

    ''' <summary>
    ''' Runs on ledger changes and extra-row merges; a hidden or disposed window is skipped, and
    ''' refresh errors never reach the caller.
    ''' </summary>
    Private Shared Sub OnLedgerChanged()
        Dim instance = _instance
        If instance IsNot Nothing AndAlso Not instance.IsDisposed AndAlso instance.Visible Then
            Try
                instance.RefreshRows()
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid from the ledger plus ExtraRows on every call instead of editing rows
    ''' in place, so the grid mirrors both sources.
    ''' </summary>
    Private Sub RefreshRows()
        Dim table As New DataTable()
        table.Columns.Add("AlertKind", GetType(String))
        table.Columns.Add("DocumentNo", GetType(String))
        table.Columns.Add("ScreenTitle", GetType(String))
        table.Columns.Add("Reason", GetType(String))
        table.Columns.Add("AlertTime", GetType(String))
        table.Columns.Add("FatoraID", GetType(Long))
        table.Columns.Add("Sheet", GetType(Long))
        table.Columns.Add("BookType", GetType(Long))
        table.Columns.Add("RowKind", GetType(String))
        table.Columns.Add("Entry", GetType(Object))
        table.Columns.Add("Leftover", GetType(Object))
        table.Columns.Add("CompanySource", GetType(String))

        Try
            ' Ledger failures are per company, so with no connection only extra rows are listed; a
            ' ledger error still lets the extra rows appear.
            Dim companySource As String =
                If(OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing,
                   OBJ.SQLconn.ConnectionString, "")
            If companySource <> "" Then
                For Each entry In VelratoInvoiceApprovalLedger.Failed(companySource)
                    ' Ten values fill the first ten columns; Leftover and CompanySource stay
                    ' DBNull for ledger rows.
                    table.Rows.Add("فاتورة لم تُعتمد",
                                   If(entry.DocumentNo.Trim() = "",
                                      entry.FatoraID.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                      entry.DocumentNo),
                                   entry.ScreenTitle, entry.FailureText,
                                   entry.StartedUtc.ToLocalTime().ToString("HH:mm:ss",
                                       System.Globalization.CultureInfo.CurrentCulture),
                                   entry.FatoraID, entry.Sheet, entry.BookType, RowKindFailed, entry)
                Next
            End If
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmApprovalAlert.RefreshRows", "", Nothing)
        End Try

        SyncLock ExtraGate
            For Each extra In ExtraRows
                ' Sourced rows of another company stay in memory but are hidden until that company
                ' is current again.
                If Not IsCurrentCompany(extra) Then Continue For
                table.Rows.Add(
                    If(extra.RowKind = RowKindPrint, "تعذرت الطباعة", "اعتماد لم يكتمل"),
                    extra.DocumentNo, extra.ScreenTitle,
                    extra.Reason, extra.AlertTime, extra.FatoraID, extra.Sheet,
                    extra.BookType, extra.RowKind, extra.Entry, extra.Leftover, extra.CompanySource)
            Next
        End SyncLock

        ' Replacing the data source drops the previous focus, so the first row is focused again.
        Grid.DataSource = table
        View.MoveFirst()

        Dim count As Integer = table.Rows.Count
        StatusLabel.Text = If(count = 0,
            "لا تنبيهات.",
            "التنبيهات: " & count.ToString("n0", System.Globalization.CultureInfo.CurrentCulture) & ". راجعها ثم «تم الاطلاع».")
        ' An empty list hides the window, without disposing it, rather than showing an empty
        ' popup.
        If count = 0 AndAlso Visible Then Hide()
        UpdateCommandState()
    End Sub

    ''' <summary>
    ''' Maps the focused grid row back to an alert. Failed rows yield a new object around the ledger
    ''' entry, or Nothing if the entry is missing; extra rows resolve to the live ExtraRows object,
    ''' so a row removed since the last refresh returns Nothing.
    ''' </summary>
    Private Function FocusedAlertRow() As ApprovalAlertRow
        Dim row = View.GetFocusedDataRow()
        If row Is Nothing Then Return Nothing
        Dim kind As String = Convert.ToString(row("RowKind"), System.Globalization.CultureInfo.InvariantCulture)
        If kind = RowKindFailed Then
            Dim entry = TryCast(row("Entry"), SilaInvoiceApprovalEntry)
            Return If(entry Is Nothing, Nothing, New ApprovalAlertRow With {
                .RowKind = kind,
                .FatoraID = Convert.ToInt64(row("FatoraID"), System.Globalization.CultureInfo.InvariantCulture),
                .Sheet = Convert.ToInt64(row("Sheet"), System.Globalization.CultureInfo.InvariantCulture),
                .BookType = Convert.ToInt64(row("BookType"), System.Globalization.CultureInfo.InvariantCulture),
                .DocumentNo = Convert.ToString(row("DocumentNo"), System.Globalization.CultureInfo.InvariantCulture),
                .ScreenTitle = Convert.ToString(row("ScreenTitle"), System.Globalization.CultureInfo.InvariantCulture),
                .Entry = entry})
        End If
        Dim fatoraId As Long = Convert.ToInt64(row("FatoraID"), System.Globalization.CultureInfo.InvariantCulture)
        Dim sheet As Long = Convert.ToInt64(row("Sheet"), System.Globalization.CultureInfo.InvariantCulture)
        Dim rowSource As String = Convert.ToString(row("CompanySource"), System.Globalization.CultureInfo.InvariantCulture)
        ' Leftover and print alerts come from the extra list; match by company as well.
        SyncLock ExtraGate
            For Each extra In ExtraRows
                If extra.RowKind = kind AndAlso extra.FatoraID = fatoraId AndAlso
                   extra.Sheet = sheet AndAlso extra.CompanySource = rowSource AndAlso
                   IsCurrentCompany(extra) Then
                    Return extra
                End If
            Next
        End SyncLock
        Return Nothing
    End Function

    Private Function OpenFocusedInvoice(Optional ByVal row As ApprovalAlertRow = Nothing) As FrmFatora
        If row Is Nothing Then row = FocusedAlertRow()
        ' Both statements after Then are conditional: without a selection the status asks for one
        ' and nothing opens.
        If row Is Nothing OrElse Not IsCurrentCompany(row) Then _
            StatusLabel.Text = "اختر تنبيهًا من الشبكة أولًا." : Return Nothing
        ' On a branch database any seeded lock note is shown in the status, yet the invoice is
        ' still opened.
        Dim lockNote As String = If(SilaBranchMode.IsBranchDatabase,
            SilaBranchMode.SeededLockNote(SilaBranchHeader.Invoice, row.FatoraID, row.Sheet), String.Empty)
        If lockNote.Length > 0 Then StatusLabel.Text = lockNote
        ' Opens the invoice screen on the alert's book type, sheet and id, titled like the
        ' originating screen and owned by this window.
        Dim fatora As New FrmFatora With {
            .FormType_Number = CInt(row.BookType),
            .DocumentType_Sheet = row.Sheet,
            .SelectedFatoraID = row.FatoraID,
            .Text = row.ScreenTitle
        }
        VelratoFormPlacement.CenterOnOwner(fatora, Me, False)
        fatora.Show(Me)
        Return fatora
    End Function

    Private Sub AcknowledgeFocusedRow()
        Dim row = FocusedAlertRow()
        If row Is Nothing Then StatusLabel.Text = "اختر تنبيهًا من الشبكة أولًا." : Return
        If row.RowKind = RowKindFailed Then
            VelratoInvoiceApprovalLedger.Acknowledge(row.Entry)
        Else
            ' Print and leftover alerts are kept in memory only and removed on acknowledge.
            SyncLock ExtraGate
                ' Removal by reference relies on FocusedAlertRow returning the live list object.
                ExtraRows.RemoveAll(Function(extra) ReferenceEquals(extra, row))
            End SyncLock
            ' Leftover alerts also delete their trace, the record that ReportLeftoverDrafts
            ' re-reports on each startup.
            If row.Leftover IsNot Nothing Then _
                VelratoInvoiceApprovalLedger.DeleteLeftoverTrace(row.Leftover.TracePath)
        End If
        RefreshRows()
    End Sub

    Private Sub BtnOpenInvoice_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOpenInvoice.Click
        OpenFocusedInvoice()
    End Sub

    Private Sub BtnAcknowledge_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAcknowledge.Click
        AcknowledgeFocusedRow()
    End Sub

    Private Sub GridDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles View.DoubleClick
        If View.FocusedRowHandle >= 0 Then OpenFocusedInvoice()
    End Sub

    Private Sub View_FocusedRowChanged(ByVal sender As Object,
                                       ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) _
                                       Handles View.FocusedRowChanged
        UpdateCommandState()
    End Sub

    Private Sub UpdateCommandState()
        Dim row = View.GetFocusedDataRow()
        Dim kind As String = If(row Is Nothing, "",
            Convert.ToString(row("RowKind"), System.Globalization.CultureInfo.InvariantCulture))
        ' Reprint is offered only on print rows, and never while a retry is running.
        BtnPrintAgain.Enabled = kind = RowKindPrint AndAlso Not _retryingReceipt
    End Sub

    Private Sub FrmApprovalAlert_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso
           VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            ' Hidden rather than closed, so the shared instance and its alerts remain for the next
            ' ShowAlert.
            Hide()
        End If
    End Sub

    Private Async Sub BtnPrintAgain_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPrintAgain.Click
        If _retryingReceipt Then Return
        Dim alertRow = FocusedAlertRow()
        ' Rows with no pending receipt retry, or with cashier print recovery switched off, just
        ' open the invoice for a manual print.
        If alertRow Is Nothing OrElse Not alertRow.RetryReceipt OrElse
           Not VelratoStartupPerformanceSwitches.CashierPrintRecovery Then
            OpenFocusedInvoice()
            Return
        End If

        _retryingReceipt = True
        UpdateCommandState()
        Try
            Dim fatora = OpenFocusedInvoice(alertRow)
            ' Stops quietly if the invoice did not open or load, or if the company changed during
            ' the wait, since the retry is bound to the row's company source.
            If fatora Is Nothing OrElse Not Await fatora.WaitForInvoiceInitialLoadAsync() OrElse
               Not IsCurrentCompany(alertRow) Then Return
            Await fatora.RetryCashierReceiptAsync(
                alertRow.FatoraID, alertRow.Sheet, alertRow.CompanySource)
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "Invoice.CashierReceiptRetry", "", Nothing)
            StatusLabel.Text = "تعذرت إعادة الطباعة. راجع الطابعة ثم أعد المحاولة."
        Finally
            _retryingReceipt = False
            ' The form may be disposed during the awaits, so the buttons are updated only while it
            ' still exists.
            If Not IsDisposed AndAlso Not Disposing Then UpdateCommandState()
        End Try
    End Sub

End Class
