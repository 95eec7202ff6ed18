' Lists, for a chosen user, the permission explanations from SilaPermissionDiagnostics, narrowed
' by a search box and a denied-only checkbox, and drives the switch between shadow and enforced
' permission models. Selecting a user flows through LoadUsers, LoadExplanations and ApplyFilter,
' and the Loading flag keeps the lookup's change event from reloading while the list is being
' filled. The equivalence tab keeps its latest report in LastEquivalence. Enabling the new model
' re-runs that check and requires a clean report before calling SetEnforcement, while reconciling
' writes new-model values back into legacy groups. After each enforcement change or reconcile, the
' buttons, title and explanations are refreshed so the form matches the stored state.
Imports System.Text
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' Permission explorer and the V1→V2 enforcement-rollout console. Pick a user and the
''' tab shows what each permission means and why it is allowed or denied. The second
''' tab runs the V1/V2 equivalence check and, only once the two models are proven to
''' agree, switches enforcement to the new model. Enforcement activates only after a
''' clean equivalence check, and can be reverted (shadow mode) at any time.
''' </summary>
Public Class FrmPermissionExplorer
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' User to preselect. The parameterless constructor passes -1, and when no row's UserNo
    ''' matches, LoadUsers falls back to the first row.
    ''' </summary>
    Private ReadOnly InitialUserNo As Long
    ''' <summary>
    ''' Full unfiltered list for the selected user. It is replaced on every load, never left null,
    ''' and the summary counts in ApplyFilter read it, while the grid gets a filtered copy.
    ''' </summary>
    Private Explanations As New List(Of VelratoPermissionExplanation)
    ''' <summary>
    ''' Most recent equivalence report, Nothing until the first check runs. BuildReportText,
    ''' BtnEnableV2 and BtnReconcile all read it.
    ''' </summary>
    Private LastEquivalence As VelratoPermissionEquivalenceReport
    ''' <summary>
    ''' True only while LoadUsers assigns the lookup's source and value, so the EditValueChanged
    ''' handler does not load explanations a second time.
    ''' </summary>
    Private Loading As Boolean

    Public Sub New()
        ' Chains with -1, so LoadUsers selects the first user by name unless a row's UserNo equals
        ' -1.
        Me.New(-1)
    End Sub

    Public Sub New(initialUserNo As Long)
        InitializeComponent()
        Me.InitialUserNo = initialUserNo
    End Sub

    Private Sub FrmPermissionExplorer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Admin rights are checked for the signed-in user, not for the user being inspected in the
        ' lookup.
        Dim isAdmin As Boolean = SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(
            VelratoWorkspaceAuthorizationService.CurrentUserNumber())
        ' Enforcement buttons are administrator-only.
        BtnEnableV2.Visible = isAdmin
        BtnShadowMode.Visible = isAdmin
        BtnReconcile.Visible = isAdmin
        ' Users and their explanations load before the enforcement state is read, which also sets
        ' the window title.
        LoadUsers()
        UpdateEnforcementButtons()
    End Sub

#Region "Layout helpers"

    ''' <summary>
    ''' Height of a group box holding a number of rows, for example 3 rows give 38 + 3 × 32 = 134.
    ''' </summary>
    Private Shared Function GroupHeight(rows As Integer) As Integer
        Return 38 + rows * 32
    End Function

    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' The resource holds SVG markup as a string, so it is encoded as UTF-8 and parsed from an
        ' in-memory stream.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigureGroup(group As GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New Padding(2)
        group.AppearanceCaption.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureCaption(label As LabelControl, name As String, caption As String)
        label.Name = name
        label.Text = caption
        label.Dock = DockStyle.Fill
        label.AutoSizeMode = LabelAutoSizeMode.None
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigurePage(page As DevExpress.XtraTab.XtraTabPage, name As String, caption As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New Size(18, 18)
    End Sub

    Private Shared Sub CenterGridText(view As GridView)
        ' Centring is set on the view's header panel and rows and then again on each column. Only
        ' columns already in view.Columns at call time are affected.
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                appearance.Options.UseTextOptions = True
                appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next
        Next
    End Sub

    Private Shared Sub ConfigureCommand(button As SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        ' Height is fixed at 41 and the caller chooses the width.
        button.Size = New Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = ImageLocation.MiddleRight
    End Sub

#End Region

#Region "Users and explanations"

    Private Sub LoadUsers()
        Loading = True
        Try
            ' A Nothing result is replaced with an empty table, so the lookup and the later row
            ' searches work when there are no users.
            Dim users As DataTable = OBJ.GetDataTable("SELECT UserNo, UserName FROM TblUser ORDER BY UserName")
            If users Is Nothing Then users = New DataTable()
            UserLookup.Properties.DataSource = users

            ' Prefers the row whose UserNo matches InitialUserNo, then the first row, and gives
            ' Nothing for an empty table. UserNo is converted through OBJ.ToDec and CLng to match
            ' the Long field.
            Dim defaultUser = If(users.Rows.Cast(Of DataRow)().FirstOrDefault(Function(row) CLng(OBJ.ToDec(row("UserNo"), Nothing)) = InitialUserNo),
                                 If(users.Rows.Count > 0, users.Rows(0), Nothing))
            ' Assigning EditValue raises EditValueChanged, which Loading suppresses here.
            UserLookup.EditValue = If(defaultUser Is Nothing, Nothing, defaultUser("UserNo"))
        Finally
            ' Loading is cleared even if the query throws. In that case the exception skips
            ' LoadExplanations below.
            Loading = False
        End Try
        LoadExplanations()
    End Sub

    Private Function SelectedUserNo() As Long
        ' -1 is the no-selection value, and callers test it as userNo < 0.
        If UserLookup.EditValue Is Nothing OrElse IsDBNull(UserLookup.EditValue) Then Return -1
        Return CLng(OBJ.ToDec(UserLookup.EditValue, Nothing))
    End Function

    Private Function SelectedUserName() As String
        Dim users = TryCast(UserLookup.Properties.DataSource, DataTable)
        Dim userNo = SelectedUserNo()
        If users Is Nothing OrElse userNo < 0 Then Return String.Empty
        ' The name is resolved from the lookup's own data source, so no second query is made. An
        ' empty string comes back if the row is gone.
        Dim row = users.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) CLng(OBJ.ToDec(r("UserNo"), Nothing)) = userNo)
        Return If(row Is Nothing, String.Empty, Convert.ToString(row("UserName")))
    End Function

    Private Sub LoadExplanations()
        Dim userNo = SelectedUserNo()
        ' With no user, the list is emptied but ApplyFilter still runs, so the grid and summary
        ' drop to zero.
        If userNo < 0 Then
            Explanations = New List(Of VelratoPermissionExplanation)
        Else
            Try
                Cursor = Cursors.WaitCursor
                ' The wait cursor is set inside the Try so the Finally always restores it.
                Explanations = SilaPermissionDiagnostics.ExplainUser(userNo, Nothing)
            Catch ex As Exception
                ' On failure the list is cleared, so the grid does not keep showing the previous
                ' user's permissions under the new user's name.
                Explanations = New List(Of VelratoPermissionExplanation)
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر قراءة صلاحيات المستخدم.", ex, "FrmPermissionExplorer.LoadExplanations", Me,
                                                            "تعذر قراءة صلاحيات المستخدم: " & ex.Message, MessageBoxIcon.Warning, "")
            Finally
                Cursor = Cursors.Default
            End Try
        End If
        ' Runs on every path, so the grid and summary always reflect the current Explanations.
        ApplyFilter()
    End Sub

    ''' <summary>
    ''' Applies the search box and the denied-only checkbox.
    ''' </summary>
    Friend Function FilteredExplanations() As List(Of VelratoPermissionExplanation)
        ' The search is normalised, then split on spaces, and every term must occur in SearchText,
        ' ignoring case. For example "sales print" keeps only items containing both words. An
        ' empty box gives no terms, so All is true and every item passes.
        Dim search = FrmSecurity.NormalizePermissionSearch(SearchBox.Text)
        Dim terms = search.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Return Explanations.Where(Function(item)
                                      ' Denied-only keeps every item whose Allowed is False, which
                                      ' takes in both the denied status and the status counted as
                                      ' blocked below.
                                      Return (Not DeniedOnly.Checked OrElse Not item.Allowed) AndAlso
                                             terms.All(Function(term) item.SearchText.IndexOf(term, StringComparison.CurrentCultureIgnoreCase) >= 0)
                                  End Function).ToList()
    End Function

    Private Sub ApplyFilter()
        Dim filtered = FilteredExplanations()
        GridControlExplain.DataSource = filtered

        ' Counts come from the full list, not the filtered one. Denied is the remainder, so 10
        ' items with 6 allowed and 1 blocked give 3 denied, while the last figure is the visible
        ' count.
        Dim allowed = Explanations.Where(Function(item) item.Allowed).Count()
        Dim blocked = Explanations.Where(Function(item) item.Status = "غير متاحة").Count()
        Dim denied = Explanations.Count - allowed - blocked
        LblSummary.Text = $"مسموحة {allowed} · ممنوعة {denied} · غير متاحة {blocked} · الظاهر {filtered.Count}"
    End Sub

#End Region

#Region "Enforcement state"

    Private Sub UpdateEnforcementButtons()
        ' If reading the state throws, the error is swallowed and "NotMigrated" remains, so both
        ' enforcement buttons end up disabled.
        Dim state = "NotMigrated"
        Try
            state = SilaPermissionDiagnostics.EnforcementState(Nothing)
        Catch
        End Try
        ' Enabling is possible only from Shadow, and reverting only from Enforced. Any other state
        ' string disables both.
        BtnEnableV2.Enabled = (state = "Shadow")
        BtnShadowMode.Enabled = (state = "Enforced")
        Text = "الإعدادات | مستكشف الصلاحيات - " & EnforcementStateText(state)
    End Sub

    Friend Shared Function EnforcementStateText(state As String) As String
        Select Case state
            Case "Enforced"
                Return "النظام الجديد مفعّل: الأدوار والاستثناءات تحكم"
            Case "Shadow"
                Return "وضع الظل: مجموعة الصلاحيات الحالية تحكم"
            ' Covers "NotMigrated" and any unrecognised state string.
            Case Else
                Return "لم تُرحّل صلاحيات هذه القاعدة بعد"
        End Select
    End Function

#End Region

#Region "User tab events"

    Private Sub UserLookup_EditValueChanged(sender As Object, e As EventArgs) Handles UserLookup.EditValueChanged
        ' Skips the reload while LoadUsers is assigning values. LoadUsers loads explanations
        ' itself afterwards.
        If Loading Then Return
        LoadExplanations()
    End Sub

    Private Sub SearchBox_EditValueChanged(sender As Object, e As EventArgs) Handles SearchBox.EditValueChanged
        ApplyFilter()
    End Sub

    Private Sub DeniedOnly_CheckedChanged(sender As Object, e As EventArgs) Handles DeniedOnly.CheckedChanged
        ApplyFilter()
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        ' The evaluator is invalidated before the explanations are rebuilt and the enforcement
        ' state is re-read.
        SilaPermissionEvaluator.Invalidate()
        LoadExplanations()
        UpdateEnforcementButtons()
    End Sub

    Private Sub FrmPermissionExplorer_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Plain Escape closes only when VelratoEscClose.ShouldClose agrees. The Return keeps the
        ' F5 check from running on the same key.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Close()
            Return
        End If
        If e.KeyCode = Keys.F5 Then
            ' F5 with any modifiers goes through the button, so keyboard and mouse share one
            ' refresh path.
            BtnRefresh.PerformClick()
            e.Handled = True
        End If
    End Sub

    Private Sub GridViewExplain_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles GridViewExplain.RowCellStyle
        ' Only the status column is recoloured. The denied status gets the skin's critical colour,
        ' the unavailable status gets the disabled text colour, and allowed rows keep the default.
        If e.Column Is ColStatus Then
            Dim status = Convert.ToString(GridViewExplain.GetRowCellValue(e.RowHandle, ColStatus))
            If status = "ممنوعة" Then
                e.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Critical
            ElseIf status = "غير متاحة" Then
                e.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.DisabledText
            End If
        End If
    End Sub

    ''' <summary>Builds the text report of what is currently visible, for support hand-off.</summary>
    Friend Function BuildReportText() As String
        Dim sb As New StringBuilder()
        ' The equivalence report is used only when that tab is selected and a check has run.
        ' Otherwise, even on that tab, the user report is built. Timestamps use the invariant
        ' culture so the format does not change with locale.
        If XtraTabControlExplorer.SelectedTabPage Is TabPageEquivalence AndAlso LastEquivalence IsNot Nothing Then
            sb.AppendLine("تقرير تطابق الصلاحيات - " & DateTime.Now.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture))
            sb.AppendLine(LblEquivalenceSummary.Text)
            For Each item In LastEquivalence.Differences
                sb.AppendLine(item.TargetType & " " & item.TargetName & " | " & item.FullCaption & " | " & item.Description & " | " & item.PermissionKey)
            Next
        Else
            sb.AppendLine("صلاحيات المستخدم: " & SelectedUserName() & " - " & DateTime.Now.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture))
            sb.AppendLine(LblSummary.Text)
            ' Uses the same filter as the grid, so the report lists exactly what is visible, while
            ' the summary line above still counts the whole list.
            For Each item In FilteredExplanations()
                sb.AppendLine(item.FullCaption & " | " & item.Status & " | " & item.ReasonText & " | " & item.PermissionKey)
            Next
        End If
        Return sb.ToString()
    End Function

    Private Sub BtnCopyReport_Click(sender As Object, e As EventArgs) Handles BtnCopyReport.Click
        Try
            ' Clipboard access can throw, and that failure is shown in the error details dialog.
            Clipboard.SetText(BuildReportText())
            XtraMessageBox.Show("نُسخ التقرير، ويمكن لصقه في رسالة إلى الدعم.", "مستكشف الصلاحيات",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر نسخ التقرير.", ex, "FrmPermissionExplorer.BtnCopyReport_Click", Me,
                                                        "تعذر نسخ التقرير: " & ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

#End Region

#Region "Equivalence and rollout"

    ''' <summary>Runs the V1/V2 equivalence check and shows the evidence.</summary>
    Friend Sub RunEquivalenceCheck()
        Try
            Cursor = Cursors.WaitCursor
            ' Exceptions from the report builder are not caught here. The cursor is still
            ' restored, but LastEquivalence and the grid keep their previous values.
            LastEquivalence = SilaPermissionDiagnostics.BuildEquivalenceReport(Nothing)
        Finally
            Cursor = Cursors.Default
        End Try

        GridControlEquivalence.DataSource = LastEquivalence.Differences
        LblEquivalenceSummary.Text = EquivalenceSummaryText(LastEquivalence)
        ' Selecting the equivalence tab lets a second Reconcile press and the copied report act on
        ' this result.
        XtraTabControlExplorer.SelectedTabPage = TabPageEquivalence
    End Sub

    ''' <summary>Renders the equivalence report as the plain-language status line.</summary>
    Friend Shared Function EquivalenceSummaryText(report As VelratoPermissionEquivalenceReport) As String
        If report Is Nothing Then Return String.Empty
        ' An error message takes priority over the counts. VB string comparison treats Nothing as
        ' empty, so a Nothing message also passes through to the counts.
        If report.ErrorMessage <> String.Empty Then Return report.ErrorMessage

        Dim text = $"فُحصت {report.GroupsChecked} مجموعة و{report.PermissionsChecked} صلاحية ({report.GroupsNotConfigured} مجموعة بلا إعداد جديد تبقى على صلاحياتها الحالية). "
        If report.IsClean Then
            text &= "لا فروق: تفعيل النظام الجديد لن يغير ما يراه أي مستخدم."
        Else
            text &= $"يوجد {report.Differences.Count} فرق يجب معالجته قبل التفعيل."
        End If
        ' Recent shadow differences are appended whenever they are positive, even on a clean
        ' report.
        If report.RecentShadowDifferences > 0 Then
            text &= $" وسُجل {report.RecentShadowDifferences} فرق أثناء الاستعمال خلال آخر 14 يومًا."
        End If
        Return text
    End Function

    Private Sub BtnCheckEquivalence_Click(sender As Object, e As EventArgs) Handles BtnCheckEquivalence.Click
        RunEquivalenceCheck()
    End Sub

    Private Sub BtnEnableV2_Click(sender As Object, e As EventArgs) Handles BtnEnableV2.Click
        ' The check is re-run instead of reusing an earlier report, so changes made since the last
        ' check are caught before enforcement switches.
        RunEquivalenceCheck()
        If LastEquivalence Is Nothing OrElse Not LastEquivalence.IsClean Then
            XtraMessageBox.Show("لا يمكن التفعيل الآن. " & EquivalenceSummaryText(LastEquivalence),
                                "تفعيل نظام الصلاحيات الجديد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim message As New StringBuilder()
        message.AppendLine("سيصبح القرار للأدوار والاستثناءات بدل أعمدة مجموعة الصلاحيات.")
        message.AppendLine("فحص التطابق نظيف، فلن يتغير ما يراه أي مستخدم الآن.")
        message.AppendLine("يمكن الرجوع في أي وقت من الزر المجاور.")
        message.AppendLine()
        ' Recent shadow differences only add a warning to the prompt. They do not block enabling.
        If LastEquivalence.RecentShadowDifferences > 0 Then
            message.AppendLine("تنبيه: سُجلت فروق أثناء الاستعمال خلال آخر 14 يومًا. راجعها قبل المتابعة.")
            message.AppendLine()
        End If
        message.Append("هل تريد التفعيل؟")

        ' Button2 makes No the default, so pressing Enter does not confirm.
        If XtraMessageBox.Show(message.ToString(), "تفعيل نظام الصلاحيات الجديد",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
            Return
        End If

        ' An empty result string means success, as ShowEnforcementResult assumes.
        Dim result = SilaPermissionDiagnostics.SetEnforcement(True, VelratoWorkspaceAuthorizationService.CurrentUserNumber(), Nothing)
        ShowEnforcementResult(result, "فُعّل نظام الصلاحيات الجديد. يطبق على المستخدمين عند دخولهم التالي.")
    End Sub

    Private Sub BtnShadowMode_Click(sender As Object, e As EventArgs) Handles BtnShadowMode.Click
        If XtraMessageBox.Show("ستعود مجموعة الصلاحيات الحالية لتحكم كما كانت قبل التفعيل. هل تريد المتابعة؟",
                               "الرجوع إلى نظام الصلاحيات الحالي",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
            Return
        End If

        ' Reverting to shadow mode needs only confirmation, with no equivalence check first.
        Dim result = SilaPermissionDiagnostics.SetEnforcement(False, VelratoWorkspaceAuthorizationService.CurrentUserNumber(), Nothing)
        ShowEnforcementResult(result, "عادت مجموعة الصلاحيات الحالية لتحكم. يطبق على المستخدمين عند دخولهم التالي.")
    End Sub

    Private Sub BtnReconcile_Click(sender As Object, e As EventArgs) Handles BtnReconcile.Click
        ' This is a two-step flow. A press with no report, or from another tab, only runs the
        ' check and explains the steps, and the next press on the equivalence tab acts on the
        ' selected rows.
        If LastEquivalence Is Nothing OrElse XtraTabControlExplorer.SelectedTabPage IsNot TabPageEquivalence Then
            RunEquivalenceCheck()
            XtraMessageBox.Show("راجع الفروق الظاهرة، وحدد ما تريد مطابقته من نوع «مجموعة»، ثم اضغط «مطابقة المحدد» مرة أخرى.",
                                "مطابقة الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Only group-type differences can be reconciled, so other selected rows are dropped.
        Dim selected = SelectedGroupDifferences()
        If selected.Count = 0 Then
            XtraMessageBox.Show("حدد في تبويب التطابق فرقًا أو أكثر من نوع «مجموعة».",
                                "مطابقة الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Each line shows the target, the permission and the new-model value that will be written
        ' into the legacy group.
        Dim list = selected.Select(Function(item) "• " & item.TargetName & ": " & item.FullCaption &
                                                 " ← " & If(item.NewAllowed, "مسموحة", "ممنوعة"))
        If XtraMessageBox.Show("ستُكتب في مجموعة الصلاحيات الحالية القيمة الموجودة في النظام الجديد:" & Environment.NewLine &
                               String.Join(Environment.NewLine, list) & Environment.NewLine & Environment.NewLine &
                               "يطبق على المستخدمين عند دخولهم التالي. هل تريد المتابعة؟",
                               "مطابقة الصلاحيات", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
            Return
        End If

        Dim failures As New List(Of String)
        For Each item In selected
            ' One call is made per difference, and a non-empty return is a failure message. The
            ' loop keeps going, so some rows can succeed while others fail.
            Dim result = SilaPermissionDiagnostics.ReconcileLegacyFromNew(item.TargetID, item.PermissionKey,
                                                                          VelratoWorkspaceAuthorizationService.CurrentUserNumber(), Nothing)
            If result <> String.Empty Then failures.Add(item.TargetName & " - " & item.FullCaption & ": " & result)
        Next

        ' The check and explanations are rebuilt whether or not anything failed, so the grid shows
        ' what remains.
        RunEquivalenceCheck()
        LoadExplanations()
        If failures.Count > 0 Then
            XtraMessageBox.Show("لم تُطابق بعض الفروق:" & Environment.NewLine & String.Join(Environment.NewLine, failures),
                                "مطابقة الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            XtraMessageBox.Show("تمت المطابقة. يطبق على المستخدمين عند دخولهم التالي.",
                                "مطابقة الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>The group-shaped rows currently selected in the equivalence grid.</summary>
    Friend Function SelectedGroupDifferences() As List(Of VelratoPermissionEquivalenceDifference)
        Dim selected As New List(Of VelratoPermissionEquivalenceDifference)
        ' Selected handles that are not data rows give Nothing from TryCast and are skipped.
        ' Contains prevents the same item from being added twice.
        For Each rowHandle In GridViewEquivalence.GetSelectedRows()
            Dim item = TryCast(GridViewEquivalence.GetRow(rowHandle), VelratoPermissionEquivalenceDifference)
            ' The type string compared here is the same one named in the reconcile prompts.
            If item IsNot Nothing AndAlso item.TargetType = "مجموعة" AndAlso Not selected.Contains(item) Then
                selected.Add(item)
            End If
        Next
        Return selected
    End Function

    Private Sub ShowEnforcementResult(result As String, successMessage As String)
        ' Either way, the buttons, title and explanations are refreshed afterwards, so they follow
        ' whatever state is now stored.
        If result <> String.Empty Then
            XtraMessageBox.Show(result, "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            XtraMessageBox.Show(successMessage, "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        UpdateEnforcementButtons()
        LoadExplanations()
    End Sub

#End Region

End Class
