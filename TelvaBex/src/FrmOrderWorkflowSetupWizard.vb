' Drives a tabbed wizard that turns a proposed order-workflow setup plan into an executed one.
' Load asks the setup service to propose a SetupPlan, shows its scalar settings on step one, and
' binds its book and group lists straight to two grids, so grid edits change the plan rows
' themselves. Moving between pages flushes open grid editors, and entering the permission page
' copies step one back into the plan and renders a summary. Execute repeats the flush and copy,
' validates, asks for confirmation, hands the plan to the service, and closes the dialog with OK
' on success.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraTab

Imports TelvaBex.VelratoOrderWorkflowSetupService

Partial Public Class FrmOrderWorkflowSetupWizard

    ''' <summary>
    ''' Shared by every handler below. It stays Nothing until Propose succeeds, which is why the
    ''' page-change handler checks it before touching the grids.
    ''' </summary>
    Private _plan As SetupPlan
    ' True after a successful execute.
    Private _done As Boolean

#Region "1) Permission and helpers"

    ''' <summary>
    ''' دخول النافذة: الإدارة فقط.
    ''' </summary>
    Public Shared Function CanUse() As Boolean
        Try
            ' A user value that converts to zero is let in without the three legacy field checks;
            ' any other user needs all three to pass.
            If CLng(OBJ.ToDec(User, Nothing)) = 0 Then Return True
            Return SilaPermissionEvaluator.CanExecuteLegacyField("BarSetting", False) AndAlso
                   SilaPermissionEvaluator.CanExecuteLegacyField("BarSheet", False) AndAlso
                   SilaPermissionEvaluator.CanExecuteLegacyField("BarSecurity", False)
        Catch
            ' Any failure in the conversion or the permission checks denies access instead of
            ' propagating.
            Return False
        End Try
    End Function

    Private Shared Function ConnectionString() As String
        ' Resolved again on each call, so Load and Execute each fetch the connection string
        ' independently.
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString("")
    End Function

    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        ' Reads the resource as a string, encodes it as UTF-8 bytes and parses those bytes as SVG
        ' markup.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

#End Region

#Region "2) Open the dialog onto the proposed plan"

    Private Sub FrmOrderWorkflowSetupWizard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' On InvalidOperationException _plan stays Nothing and the form remains open, showing
            ' only the error text.
            _plan = Propose(ConnectionString())
        Catch ex As InvalidOperationException
            ' ShowStep must run before the message is set, because SyncButtons overwrites
            ' StatusLine with the step caption.
            ShowStep(0)
            StatusLine.Text = ex.Message
            BtnExecute.Enabled = False
            Return
        End Try

        ' ----- surface the proposed defaults on step one
        ScopeRadio.SelectedIndex = If(_plan.Purchases AndAlso _plan.Sales, 0,
                                   If(_plan.Purchases, 1, 2))
        ' The mapping is FromOrdered to index 1, Both to 2, and anything else to 0.
        ' CopyStepOneToPlan reads index 0 back as FromFulfilled, so any other policy is replaced
        ' when the plan is copied back.
        PolicyRadio.SelectedIndex = If(_plan.BillingPolicy = VelratoOrderBillingPolicy.FromOrdered, 1,
                                    If(_plan.BillingPolicy = VelratoOrderBillingPolicy.Both, 2, 0))
        VarianceEdit.EditValue = _plan.VarianceTolerancePercent
        LimitEdit.EditValue = _plan.ApprovalLimit
        AutoPermitCheck.Checked = _plan.AutoPermit

        ' ----- the grids edit the cached plan rows in place
        GridBooks.DataSource = _plan.Books
        GridGroups.DataSource = _plan.Groups

        ' Applied once here, because setting SelectedIndex above may run before the grids have
        ' their data source.
        ApplyScopeFilter()
        ShowStep(0)
    End Sub

#End Region

#Region "3) Scope hides the other side's books (view only, plan untouched)"

    Private Sub ApplyScopeFilter()
        If ScopeRadio.SelectedIndex = 1 Then
            ' Index 1 keeps rows whose Purchases flag is True, index 2 keeps rows where it is
            ' False, and any other index clears the column filter.
            colBookPurchases.FilterInfo = New ColumnFilterInfo("[Purchases] = True", "المشتريات فقط")
        ElseIf ScopeRadio.SelectedIndex = 2 Then
            colBookPurchases.FilterInfo = New ColumnFilterInfo("[Purchases] = False", "المبيعات فقط")
        Else
            colBookPurchases.FilterInfo = Nothing
        End If
    End Sub

    Private Sub ScopeRadio_EditValueChanged(sender As Object, e As EventArgs) Handles ScopeRadio.EditValueChanged
        ' The books stay in the plan while hidden; only the view is filtered.
        ApplyScopeFilter()
    End Sub

#End Region

#Region "4) Page navigation"

    Private Sub ShowStep(ByVal index As Integer)
        ' Clamps to the valid page range; with three pages, a request for index 5 lands on 2 and a
        ' request for -1 lands on 0.
        Steps.SelectedTabPageIndex = Math.Max(0, Math.Min(index, Steps.TabPages.Count - 1))
        SyncButtons()
    End Sub

    Private Sub SyncButtons()
        Dim index As Integer = Steps.SelectedTabPageIndex
        ' Once _done is set, Back stays disabled whatever page is shown. Next and Execute swap, so
        ' exactly one of them is visible.
        BtnBack.Enabled = index > 0 AndAlso Not _done
        BtnNext.Visible = index < Steps.TabPages.Count - 1
        BtnExecute.Visible = index = Steps.TabPages.Count - 1
        ' Drops the first three characters of the page caption, so every tab caption must be at
        ' least three characters long or Substring throws.
        StatusLine.Text = "الخطوة " & (index + 1).ToString(Globalization.CultureInfo.InvariantCulture) &
                          " من " & Steps.TabPages.Count.ToString(Globalization.CultureInfo.InvariantCulture) & ": " &
                          Steps.SelectedTabPage.Text.Substring(3)
    End Sub

    Private Sub Steps_SelectedPageChanged(sender As Object, e As TabPageChangedEventArgs) Handles Steps.SelectedPageChanged
        ' Reached when the event fires before Load assigns the plan or after Propose failed; in
        ' that case there are no bound rows to flush.
        If _plan Is Nothing Then
            SyncButtons()
            Return
        End If

        ' Flush any open editor so edits commit to the cached plan rows.
        ViewBooks.CloseEditor() : ViewGroups.CloseEditor()
        ' CloseEditor posts the cell value and UpdateCurrentRow commits the row; without both, a
        ' value still being typed would be missing from the summary.
        ViewBooks.UpdateCurrentRow() : ViewGroups.UpdateCurrentRow()

        ' The summary is rebuilt only on arrival at the permission page, so it reflects step one
        ' as it stands at that moment.
        If e.Page Is PagePerms Then RefreshSummary()
        SyncButtons()
    End Sub

#End Region

#Region "5) Grid editing rules"

    Private Sub ViewBooks_ShowingEditor(sender As Object, e As CancelEventArgs) Handles ViewBooks.ShowingEditor
        ' No focused row cancels editing. Name and prefix are editable only on Create rows,
        ' Include is editable on anything but Exists rows, and every other column is read-only.
        Dim row As BookPlan = TryCast(ViewBooks.GetFocusedRow(), BookPlan)
        If row Is Nothing Then
            e.Cancel = True
        ElseIf ViewBooks.FocusedColumn Is colBookName OrElse ViewBooks.FocusedColumn Is colBookPrefix Then
            ' only a new book is created, so only it takes a name and prefix
            e.Cancel = Not (row.Action = BookAction.Create)
        ElseIf ViewBooks.FocusedColumn Is colBookInclude Then
            ' an existing book in scope is marked in place, not re-included
            e.Cancel = (row.Action = BookAction.Exists)
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub ViewGroups_ShowingEditor(sender As Object, e As CancelEventArgs) Handles ViewGroups.ShowingEditor
        ' Only the Include and Role columns open an editor, and never on a row that is already
        ' granted.
        Dim row As GroupPlan = TryCast(ViewGroups.GetFocusedRow(), GroupPlan)
        ' a group with a standing grant only shows the flag; it is not
        ' re-granted or re-roled
        e.Cancel = row Is Nothing OrElse
                   (ViewGroups.FocusedColumn IsNot colGroupInclude AndAlso
                    ViewGroups.FocusedColumn IsNot colGroupRole) OrElse row.AlreadyGranted
    End Sub

    Private Sub ViewBooks_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) _
        Handles ViewBooks.CustomColumnDisplayText
        ' U+202A and U+202C are the Unicode left-to-right embedding and pop-directional-formatting
        ' marks wrapped around the text.
        If e.Column Is colBookPrefix AndAlso Not String.IsNullOrEmpty(e.DisplayText) Then
            ' isolate inside the RTL form so the Latin prefix displays
            e.DisplayText = ChrW(&H202A) & e.DisplayText & ChrW(&H202C)
        End If
    End Sub

#End Region

#Region "6) Forward, back, close"

    ''' <summary>
    ''' ShowStep clamps the index, so pressing Next on the last page cannot overrun.
    ''' </summary>
    Private Sub BtnNext_Click(sender As Object, e As EventArgs) Handles BtnNext.Click
        ShowStep(Steps.SelectedTabPageIndex + 1)
    End Sub

    Private Sub BtnBack_Click(sender As Object, e As EventArgs) Handles BtnBack.Click
        ShowStep(Steps.SelectedTabPageIndex - 1)
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

#End Region

#Region "7) Copy the form into the plan and validate"

    Private Sub CopyStepOneToPlan()
        ' Index 0 sets both sides, 1 purchases only, and 2 sales only. An index of -1 also sets
        ' both, and the plan is already changed before ValidatePlan rejects that case.
        _plan.Purchases = (ScopeRadio.SelectedIndex <> 2)
        _plan.Sales = (ScopeRadio.SelectedIndex <> 1)
        _plan.BillingPolicy = If(PolicyRadio.SelectedIndex = 1, VelratoOrderBillingPolicy.FromOrdered,
                               If(PolicyRadio.SelectedIndex = 2, VelratoOrderBillingPolicy.Both,
                                  VelratoOrderBillingPolicy.FromFulfilled))
        ' Reads from the editors, not the plan, so the values typed on step one win over the
        ' proposed ones.
        _plan.VarianceTolerancePercent = CDec(OBJ.ToDec(VarianceEdit.EditValue, Nothing))
        _plan.ApprovalLimit = CDec(OBJ.ToDec(LimitEdit.EditValue, Nothing))
        _plan.AutoPermit = AutoPermitCheck.Checked
    End Sub

    Private Function ValidatePlan() As String
        If ScopeRadio.SelectedIndex < 0 Then Return "اختر نطاق الدورة."
        If PolicyRadio.SelectedIndex < 0 Then Return "اختر سياسة الفوترة."

        ' Only in-scope books that will be created are checked; books being marked or reused carry
        ' no name or prefix rules here.
        Dim active As List(Of BookPlan) = _plan.ActiveBooks().
            Where(Function(b As BookPlan) b.Action = BookAction.Create).ToList()
        For Each b As BookPlan In active
            If String.IsNullOrWhiteSpace(b.Name) Then Return "اكتب اسمًا لدفتر «" & b.TypeName & "»."
            ' ValidatePrefix returns an empty string for a valid prefix; the first failing book
            ' stops the loop.
            Dim bad As String = VelratoDocumentNumbering.ValidatePrefix(b.Prefix)
            If bad <> "" Then Return b.Name & ": " & bad
        Next

        ' Names are trimmed and compared case-insensitively, so "Sales" and " sales" count as
        ' duplicates.
        Dim names As List(Of String) = active.Select(Function(b) b.Name.Trim()).ToList()
        If names.Count > 0 AndAlso names.Distinct(StringComparer.OrdinalIgnoreCase).Count() <> names.Count _
            Then Return "اسمان متطابقان لدفترين؛ غيّر أحدهما."

        ' Blank prefixes are left out, so several created books may share an empty prefix without
        ' failing this check.
        Dim prefixes As List(Of String) = active.Where(Function(b) b.Prefix.Trim() <> "").
            Select(Function(b) b.Prefix.Trim()).ToList()
        If prefixes.Count > 0 AndAlso prefixes.Distinct(StringComparer.OrdinalIgnoreCase).Count() <> prefixes.Count _
            Then Return "بادئتان متطابقتان لدفترين؛ غيّر إحداهما."

        Return ""
    End Function

    Private Function ScopeCaption() As String
        ' A missing selection (-1) falls back to the first item's caption; an empty item list
        ' yields an empty string.
        Dim idx As Integer = Math.Max(0, ScopeRadio.SelectedIndex)
        If idx >= ScopeRadio.Properties.Items.Count Then Return ""
        Return ScopeRadio.Properties.Items(idx).Description
    End Function

    Private Function PolicyCaption() As String
        Dim idx As Integer = Math.Max(0, PolicyRadio.SelectedIndex)
        If idx >= PolicyRadio.Properties.Items.Count Then Return ""
        Return PolicyRadio.Properties.Items(idx).Description
    End Function

#End Region

#Region "8) The permission step shows exactly what execute will do"

    ''' <summary>
    ''' Copies step one into the plan and renders what execute will do.
    ''' </summary>
    Private Sub RefreshSummary()
        ' The plan must be updated first, because ActiveBooks below may depend on the Purchases
        ' and Sales flags set here.
        CopyStepOneToPlan()
        Dim summaryText As String = BuildSummary()
        SummaryMemo.Text = summaryText
        ' scroll when the plan outgrows the box
        SummaryMemo.Properties.ScrollBars = If(summaryText.Length > 700, ScrollBars.Vertical, ScrollBars.None)
    End Sub

    Private Function BuildSummary() As String
        Dim s As New System.Text.StringBuilder()
        s.AppendLine("النطاق: " & ScopeCaption())
        s.AppendLine("سياسة الفوترة: " & PolicyCaption())

        ' With the invariant format "0.###", 2.5 prints as 2.5 and 3 prints as 3.
        Dim tolerance As Decimal = CDec(OBJ.ToDec(VarianceEdit.EditValue, Nothing))
        s.AppendLine("نسبة سماح فروق الشراء: " & tolerance.ToString("0.###", Globalization.CultureInfo.InvariantCulture) & "%")
        Dim limit As Decimal = CDec(OBJ.ToDec(LimitEdit.EditValue, Nothing))
        ' Zero or a negative limit is shown as no limit; 1234.5 prints as 1,234.500 under "n3".
        s.AppendLine("حد اعتماد الأوامر: " & If(limit <= 0D, "بلا حد", limit.ToString("n3", Globalization.CultureInfo.InvariantCulture)))
        s.AppendLine("إذن معلّق تلقائيًا عند تأكيد الأمر: " & If(AutoPermitCheck.Checked, "نعم", "لا"))

        Dim inscope As List(Of BookPlan) = _plan.ActiveBooks().ToList()
        ' Ordinary books are listed only when marked, while permit-invoice and production books
        ' are listed only when created or reused; other combinations appear in no list.
        Dim marked As List(Of BookPlan) = inscope.Where(Function(b) Not b.IsPermitInvoiceBook _
            AndAlso Not b.IsProductionBook AndAlso b.Action = BookAction.Mark).ToList()
        Dim created As List(Of BookPlan) = inscope.Where(Function(b) (b.IsPermitInvoiceBook OrElse
            b.IsProductionBook) AndAlso b.Action = BookAction.Create).ToList()
        Dim reused As List(Of BookPlan) = inscope.Where(Function(b) (b.IsPermitInvoiceBook OrElse
            b.IsProductionBook) AndAlso b.Action = BookAction.UseExisting).ToList()

        ' Groups are counted only when included and when they carry a positive group number.
        Dim granted As List(Of GroupPlan) = _plan.Groups.Where(Function(g) g.Include AndAlso g.GroupNo > 0L).ToList()

        s.AppendLine()
        s.AppendLine("دفاتر ستدخل الدورة (" & marked.Count.ToString(Globalization.CultureInfo.InvariantCulture) & "): " &
                     String.Join("، ", marked.Select(Function(b) b.Name)))
        If created.Count > 0 Then _
            s.AppendLine("دفاتر ستُنشأ (" & created.Count.ToString(Globalization.CultureInfo.InvariantCulture) & "): " &
                         String.Join("، ", created.Select(Function(b) b.Name)))
        If reused.Count > 0 Then _
            s.AppendLine("دفاتر موجودة ستُستعمل (" & reused.Count.ToString(Globalization.CultureInfo.InvariantCulture) & "): " &
                         String.Join("، ", reused.Select(Function(b) b.Name)))

        s.AppendLine("مجموعات ستُمنح صلاحيات الدورة (" & granted.Count.ToString(Globalization.CultureInfo.InvariantCulture) & "): " &
                     String.Join("، ", granted.Select(Function(g) g.GroupName & " (" & g.RoleCaption & ")")))

        s.AppendLine()
        s.AppendLine("اضغط «تنفيذ التهيئة». كل ما سبق يُنفذ في خطوة واحدة؛ وإن تعذر شيء لا يُكتب شيء.")
        Return s.ToString()
    End Function

#End Region

#Region "9) Execute the plan in one transaction"

    Private Sub BtnExecute_Click(sender As Object, e As EventArgs) Handles BtnExecute.Click
        ViewBooks.CloseEditor() : ViewGroups.CloseEditor()
        ViewBooks.UpdateCurrentRow() : ViewGroups.UpdateCurrentRow()
        CopyStepOneToPlan()

        Dim problem As String = ValidatePlan()
        If problem <> "" Then
            XtraMessageBox.Show(Me, problem, "تهيئة دورة الأوامر",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        If XtraMessageBox.Show(Me, "تنفيذ التهيئة الآن؟", "تهيئة دورة الأوامر",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        ' Disabled before the call so a second click cannot start another execute while the first
        ' is running.
        BtnExecute.Enabled = False
        Me.UseWaitCursor = True
        Try
            ' The current user value is passed to Execute as a Long after the same conversion
            ' CanUse uses.
            Dim result As SetupResult = Execute(ConnectionString(), _plan, CLng(OBJ.ToDec(User, Nothing)))
            ' Set before logging, so the Back button stays disabled even if anything after this
            ' line fails.
            _done = True
            ' Newlines in the summary are replaced with spaces so the history entry stays on one
            ' line.
            SetUserHistory(0L, 0L, "تهيئة دورة الأوامر",
                           "تهيئة دورة الأوامر: " & result.Summary().Replace(Environment.NewLine, " ") &
                           " عند الساعة: " & CStr(Now))
            StatusLine.Text = result.Summary()
            SummaryMemo.Text = result.Summary()
            XtraMessageBox.Show(Me, result.Summary(), "تهيئة دورة الأوامر",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The setup is saved: close the dialog.
            Me.DialogResult = DialogResult.OK
            ' The button is left disabled on success because the form closes.
            Me.Close()
        Catch ex As InvalidOperationException
            XtraMessageBox.Show(Me, ex.Message, "تهيئة دورة الأوامر",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Re-enabled so the user can correct the plan and try again without reopening the
            ' wizard.
            BtnExecute.Enabled = True
        Catch ex As Exception
            ' Any other failure goes to the error details dialog.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذرت تهيئة دورة الأوامر ولم يُكتب شيء. تحقق من البيانات ثم أعد المحاولة.",
                ex, "FrmOrderWorkflowSetupWizard.BtnExecute_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
            ' Same recovery as above, after the details dialog has shown the exception.
            BtnExecute.Enabled = True
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

#End Region

#Region "10) Keyboard"

    Private Sub FrmOrderWorkflowSetupWizard_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Esc closes only with no modifier keys and only when VelratoEscClose allows it. The
        ' designer's KeyPreview lets the form see the key before the focused control does.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            ' Marking the key handled keeps Esc from reaching other handlers once the form is
            ' closing.
            e.Handled = True
            Me.Close()
        End If
    End Sub

#End Region

End Class
