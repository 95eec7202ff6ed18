' Hosts a DevExpress dialog for administering a cloud customer. Once an administrator password is
' accepted, it loads a snapshot of the customer and its companies, lets the user submit create,
' rename, reset and delete requests, and follows each request on the server until it completes.
' Every long step runs under the _busy flag, and SetBusy works out which controls are usable from
' that flag, the loaded snapshot and whether SilaCloudRuntime reports a pending administration. A
' pending request comes first: opening the form or pressing the continue button resumes it instead
' of reloading. Closing the form cancels the shared token, so awaited calls stop.
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

Partial Public Class FrmCloudAdministration

    Private _password As String
    ''' <summary>
    ''' Stays Nothing until ReloadSnapshot succeeds; command clicks are ignored while it is Nothing.
    ''' </summary>
    Private _snapshot As SilaCloudAdministrationSnapshot
    ''' <summary>
    ''' Re-entrancy guard shared by every async handler; it is set before SetBusy and cleared in
    ''' Finally, so a failed or cancelled step still re-enables the form.
    ''' </summary>
    Private _busy As Boolean
    ''' <summary>
    ''' Passed to every server call and delay, and cancelled on close, so polling stops once the
    ''' window is gone.
    ''' </summary>
    Private ReadOnly _cancel As New Threading.CancellationTokenSource
    ''' <summary>
    ''' Company to focus after each reload, matched by CompanyId.
    ''' </summary>
    Private ReadOnly _selected As Guid?

    Public Sub New(Optional selected As Guid? = Nothing)
        InitializeComponent()
        _selected = selected
    End Sub

    ''' <summary>
    ''' Lets a caller hand over an already known password. It is checked before it is stored, so
    ''' AdministrationShown then skips its own prompt.
    ''' </summary>
    Friend Sub UseAdministrationPassword(password As String)
        If Not SilaCloudPolicy.IsConnectionAdministrator(password) Then Throw New UnauthorizedAccessException("كلمة المرور غير صحيحة.")
        _password = password
    End Sub

    Private Sub BindSelectedCompany() Handles companiesView.FocusedRowChanged
        Dim company As SilaCloudCompany = TryCast(companiesView.GetFocusedRow(), SilaCloudCompany)
        companyEditor.Text = If(company Is Nothing, "", company.CompanyName)
        ' The trial-days editor only matters for trial access, so it stays disabled for any other
        ' AccessKind and while a request runs.
        daysEditor.Enabled = _snapshot IsNot Nothing AndAlso _snapshot.AccessKind = "Trial" AndAlso Not _busy
    End Sub

    Private Sub SetBusy()
        If IsDisposed Then Return
        editorLayout.Enabled = Not _busy
        daysEditor.Enabled = Not _busy AndAlso _snapshot IsNot Nothing AndAlso _snapshot.AccessKind = "Trial"
        ' While a request is pending, all commands are disabled, so the continue button is the
        ' only way forward and a second request cannot be started.
        commandsLayout.Enabled = Not _busy AndAlso _snapshot IsNot Nothing AndAlso SilaCloudRuntime.PendingAdministration() Is Nothing
        continueButton.Enabled = Not _busy
        continueButton.Text = If(SilaCloudRuntime.PendingAdministration() Is Nothing, "تحديث البيانات", "متابعة العملية")
        unlinkButton.Enabled = Not _busy AndAlso SilaCloudRuntime.IsBound AndAlso SilaCloudPolicy.IsConnectionAdministrator(_password)
    End Sub

    Private Sub UnlinkClicked(sender As Object, e As EventArgs) Handles unlinkButton.Click
        ' Also checks Enabled, so a click is ignored unless the binding and password conditions
        ' from SetBusy still hold.
        If _busy OrElse Not unlinkButton.Enabled Then Return
        Try
            If FrmConnectServer.ConfirmRemoveCloudConnection(Me, _password) Then
                DialogResult = DialogResult.OK
                Close()
            End If
        Catch ex As Exception
            If Not IsDisposed Then statusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmCloudAdministration.UnlinkClicked", ex.Message)
        End Try
    End Sub

    Private Sub AdministrationClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        _cancel.Cancel()
        ' Drops the password once the window closes.
        _password = Nothing
    End Sub

    Private Sub CompanyDisplay(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles companiesView.CustomColumnDisplayText
        If e.Column.FieldName <> "Lifecycle" Then Return
        ' Lifecycle values without a case here keep the grid's default text.
        Select Case Convert.ToString(e.Value)
            Case "TrialActive" : e.DisplayText = "تجريبية"
            Case "Paid" : e.DisplayText = "مدفوعة"
            Case "Empty" : e.DisplayText = "بلا قاعدة بيانات"
            Case "Provisioning" : e.DisplayText = "جارٍ التجهيز"
            Case "Deleting" : e.DisplayText = "جارٍ الحذف"
        End Select
    End Sub

    Private Async Sub ContinueClicked(sender As Object, e As EventArgs) Handles continueButton.Click
        If _busy Then Return
        _busy = True
        SetBusy()
        Try
            If SilaCloudRuntime.PendingAdministration() IsNot Nothing Then
                Await ContinuePending()
            Else
                Await ReloadSnapshot()
            End If
        Catch ex As Exception
            If Not IsDisposed Then statusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmCloudAdministration.ContinueClicked", ex.Message)
        Finally
            _busy = False
            SetBusy()
        End Try
    End Sub

    Private Async Function ContinuePending() As Task
        Dim pending = SilaCloudRuntime.PendingAdministration()
        ' Returns at once when the runtime reports no pending request, for example when a submit
        ' left nothing recorded.
        If pending Is Nothing Then Return
        Dim status As SilaCloudAdministrationInfo = Nothing
        Dim notFound = False
        Try
            status = Await SilaCloudRuntime.AdministrationStatusAsync(pending.RequestId, _cancel.Token)
        Catch ex As SilaCloudRequestException When ex.StatusCode = 404
            notFound = True
        End Try
        If notFound Then
            ' A resubmitted Create needs an initial password; if none is stored the user is asked
            ' again, and cancelling that prompt leaves the request pending.
            If pending.Action = "Create" AndAlso String.IsNullOrEmpty(pending.InitialPassword) Then
                pending.InitialPassword = FrmCloudTrial.AskInitialPassword(Me, pending.CustomerName)
                If pending.InitialPassword Is Nothing Then Return
            End If
            status = Await SilaCloudRuntime.SubmitAdministrationAsync(pending, _password, _cancel.Token)
        End If
        ' Polls at most 90 times with a 2 second delay, about three minutes. If the request never
        ' completes, the method returns without error and the request stays pending, to be resumed
        ' later.
        For wait = 1 To 90
            If status.State = "Completed" Then
                SilaCloudRuntime.CompleteAdministration(status)
                If IsDisposed Then Return
                ' Picks the message by action: a Create with an initial password shows the login
                ' name; DeleteCustomer reports the removal; Reset, or a Create without a password,
                ' reports the default administrator login; anything else gets a generic success
                ' text.
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, If(status.Action = "Create" AndAlso Not String.IsNullOrEmpty(pending.InitialPassword), "تم إنشاء الشركة. اسم الدخول: " & pending.CustomerName & ControlChars.CrLf & "استخدم كلمة المرور التي اخترتها.", If(status.Action = "DeleteCustomer", "تم حذف العميل وبياناته السحابية. يمكنك بدء الإعداد من جديد.", If(status.Action = "Reset" OrElse status.Action = "Create", "اكتملت تهيئة القاعدة. افتح الشركة من جديد للدخول بحساب المدير وكلمة المرور 00.", "اكتملت العملية بنجاح."))), "إدارة سيلا", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                DialogResult = DialogResult.OK
                Close()
                Return
            End If
            ' A non-empty ErrorCode only changes the wording; polling goes on, since the state is
            ' not Completed.
            If Not IsDisposed Then statusLabel.Text = If(String.IsNullOrEmpty(status.ErrorCode), "جارٍ تنفيذ العملية على السيرفر. يمكنك إغلاق الشاشة ومتابعتها لاحقًا.", "تعذر إكمال إحدى الخطوات؛ سيعيد السيرفر المحاولة دون تكرار العملية.")
            Await Task.Delay(2000, _cancel.Token)
            status = Await SilaCloudRuntime.AdministrationStatusAsync(pending.RequestId, _cancel.Token)
        Next
    End Function

    Private Async Sub CommandClicked(sender As Object, e As EventArgs) Handles saveButton.Click, resetButton.Click, newButton.Click, deleteDatabaseButton.Click, deleteCompanyButton.Click, deleteCustomerButton.Click
        If _busy OrElse _snapshot Is Nothing Then Return
        ' Each command button's Tag carries the action name sent to the server.
        Dim action As String = Convert.ToString(CType(sender, SimpleButton).Tag)
        Dim row As SilaCloudCompany = TryCast(companiesView.GetFocusedRow(), SilaCloudCompany)
        ' Create, DeleteCustomer and Rename may run without a focused company; every other action
        ' needs a row.
        If action <> "Create" AndAlso action <> "DeleteCustomer" AndAlso action <> "Rename" AndAlso row Is Nothing Then
            statusLabel.Text = "اختر الشركة أولًا."
            Return
        End If
        ' Rename, Reset and Create need a customer name. They also need a company name, except for
        ' a Rename with no focused row, which renames only at the customer level.
        If {"Rename", "Reset", "Create"}.Contains(action) AndAlso (String.IsNullOrWhiteSpace(customerEditor.Text) OrElse ((row IsNot Nothing OrElse action <> "Rename") AndAlso String.IsNullOrWhiteSpace(companyEditor.Text))) Then
            statusLabel.Text = "أدخل اسم العميل واسم الشركة."
            Return
        End If
        Dim confirm = ""
        ' Irreversible actions need an explicit Yes, with No as the default button. The confirmed
        ' target name is then sent as Confirmation, e.g. deleting company "Alpha" sends "Alpha",
        ' and DeleteCustomer sends the snapshot's customer name.
        If {"Reset", "DeleteDatabase", "DeleteCompany", "DeleteCustomer"}.Contains(action) Then
            Dim targetName = If(action = "DeleteCustomer", _snapshot.CustomerName, row.CompanyName)
            Dim explanation = If(action = "Reset", "ستُحذف الحركات وتُجهز قاعدة فارغة. يبقى الترخيص المدفوع، وتبدأ المدة المحددة للتجريبي بعد نجاح التجهيز.",
                If(action = "DeleteDatabase", "ستُحذف قاعدة البيانات ونسخها من السيرفر. يبقى سجل الشركة لإعادة تهيئتها لاحقًا.",
                If(action = "DeleteCompany", "ستُحذف الشركة وقاعدة بياناتها ونسخها من السيرفر. يبقى حساب العميل.",
                "سيُحذف العميل وجميع شركاته وقواعدها ونسخها وارتباطات أجهزته من السحابة.")))
            Dim prompt = "«" & targetName & "»" & ControlChars.CrLf & explanation & ControlChars.CrLf &
                         "النسخ المحفوظة خارج السيرفر وتراخيص مركز التفعيل تبقى كما هي." & ControlChars.CrLf &
                         "تنفيذ العملية الآن؟"
            If DevExpress.XtraEditors.XtraMessageBox.Show(Me, prompt, "تأكيد عملية نهائية — إدارة سيلا", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                statusLabel.Text = "لم تُنفذ العملية."
                Return
            End If
            confirm = targetName
        End If
        Dim request = New SilaCloudAdministrationRequest With {
            .Action = action,
            .CompanyId = If(action = "Create" OrElse action = "DeleteCustomer", New Guid?(), If(row Is Nothing, New Guid?(), New Guid?(row.CompanyId))),
            .CustomerName = customerEditor.Text.Trim(),
            .Contact = phoneEditor.Text.Trim(),
            .CompanyName = companyEditor.Text.Trim(),
            .TrialDays = Convert.ToInt32(daysEditor.Value),
            .Confirmation = confirm
        }
        _busy = True
        SetBusy()
        Try
            If action = "Create" Then
                request.InitialPassword = FrmCloudTrial.AskInitialPassword(Me, request.CustomerName)
                ' Returning here still runs Finally, so cancelling the password prompt clears the
                ' busy state.
                If request.InitialPassword Is Nothing Then Return
            End If
            Await SilaCloudRuntime.SubmitAdministrationAsync(request, _password, _cancel.Token)
            ' Follows the request through whatever PendingAdministration reports, so the submit
            ' and the polling share one path with a resumed request.
            Await ContinuePending()
        Catch ex As Exception
            If Not IsDisposed Then statusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmCloudAdministration.CommandClicked", ex.Message)
        Finally
            _busy = False
            SetBusy()
        End Try
    End Sub

    Private Async Sub AdministrationShown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Prompts with a masked editor only when no valid password was set beforehand; an empty or
        ' cancelled input closes the form.
        If Not SilaCloudPolicy.IsConnectionAdministrator(_password) Then
            Using input = New TextEdit()
                input.Properties.UseSystemPasswordChar = True
                _password = Convert.ToString(DevExpress.XtraEditors.XtraInputBox.Show(New XtraInputBoxArgs() With {.Caption = "التحقق", .Prompt = "كلمة المرور", .Editor = input}))
            End Using
        End If
        If String.IsNullOrEmpty(_password) Then
            Close()
            Return
        End If
        _busy = True
        SetBusy()
        Try
            If SilaCloudRuntime.PendingAdministration() IsNot Nothing Then
                Await ContinuePending()
            Else
                Await ReloadSnapshot()
            End If
        Catch ex As Exception
            If Not IsDisposed Then statusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmCloudAdministration.AdministrationShown", ex.Message)
        Finally
            _busy = False
            SetBusy()
        End Try
    End Sub

    Private Async Function ReloadSnapshot() As Task
        Dim snapshot = Await SilaCloudRuntime.AdministrationSnapshotAsync(_password, _cancel.Token)
        ' The form may have closed during the request, so nothing is bound to disposed controls.
        If IsDisposed Then Return
        _snapshot = snapshot
        customerEditor.Text = snapshot.CustomerName
        phoneEditor.Text = snapshot.Contact
        companiesGrid.DataSource = snapshot.Companies
        If _selected.HasValue Then
            ' Scans the visible rows and focuses the one whose CompanyId matches _selected.
            For row = 0 To companiesView.DataRowCount - 1
                Dim company = TryCast(companiesView.GetRow(row), SilaCloudCompany)
                If company IsNot Nothing AndAlso company.CompanyId = _selected.Value Then companiesView.FocusedRowHandle = row
            Next
        End If
        ' Called directly because focus may not change, for example when the matching row is
        ' already focused, and then FocusedRowChanged would not rebind the editors.
        BindSelectedCompany()
        statusLabel.Text = If(snapshot.AccessKind = "Paid", "النسخة مدفوعة. إعادة التهيئة تحتفظ بالترخيص وصلاحيته.", "النسخة تجريبية. يحدد أدمن سيلا مدة القاعدة الجديدة عند إعادة التهيئة.")
    End Function
End Class
