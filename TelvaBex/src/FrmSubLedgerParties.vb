' Lists the sub-ledger accounts under the control accounts the user may pick, with each account's
' stored balance and latest movement date. From this list it opens the account card, the statement
' and the party card. On first show it checks licence, permission and company enablement, then
' keeps only the control accounts whose party type passes the pick policy. It fills the type and
' control pickers while the _loading guard is set, and only then loads the grid. ReloadParties
' runs one query per control account in scope, merges the results, applies party grouping and
' column visibility, and restores focus. Picker and checkbox changes all lead to ScopeChanged, and
' each command reloads afterwards with the affected account kept focused.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Public Class FrmSubLedgerParties

    ''' <summary>
    ''' Tree ID of a control account to preselect when the form opens; it is applied only if that
    ''' control survives the permission filter in FormShown.
    ''' </summary>
    Public Property SelectedControlTreeID As Long
    ''' <summary>
    ''' Control accounts that passed the party-type pick filter; pickers, scope and commands all
    ''' look controls up here, so a control outside this list cannot be reached from the screen.
    ''' </summary>
    Private _controls As New List(Of SilaSubLedgerControl)
    ''' <summary>
    ''' Passed to PartyScopePredicate; FormShown replaces it with the company setting before any
    ''' query runs.
    ''' </summary>
    Private _chartMode As Integer = 2
    ''' <summary>
    ''' True while pickers are filled from code, so their change events return early instead of
    ''' reloading midway.
    ''' </summary>
    Private _loading As Boolean

    Private ReadOnly Property ConnectionString As String
        Get
            Return OBJ.SQLconn.ConnectionString
        End Get
    End Property

#Region "Data Loading"

    Private Sub FormShown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Any failure during setup shows the error and closes the form, so it never stays open
        ' half-initialised.
        Try
            ' شاشة تشغيلية: تحتاج ترخيص شاشة الحسابات وصلاحية تنفيذ الحد؛ ولا تبدأ
            ' بلا حسابات إجمالية مفعّلة للشركة ومسموحًا لها بنوع حسابات تحليلية.
            If Not VelratoModuleAccessService.ScopeAvailable("AccountCards") _
                OrElse Not SilaPermissionEvaluator.CanExecuteLegacyField("BarSubLedgerParties", True) Then
                Throw New UnauthorizedAccessException("ليس لديك ترخيص أو صلاحية شاشة الحسابات التحليلية.")
            End If
            If Not SilaSubLedgerSettings.IsEnabled() Then
                Throw New InvalidOperationException("الأستاذ المساعد غير مفعّل لهذه الشركة. فعّله من «إعداد الأستاذ المساعد».")
            End If

            ' عمود «حسب البطاقة» (المجمّع حسب الطرف) يظهر فقط حين تكون البطاقة مفعّلة.
            GroupByPartyEditor.Visible = VelratoPartyLinkService.Active()
            ' Column 5 of the parent layout holds the group-by-party checkbox; a width of 0
            ' collapses that column when the checkbox is hidden.
            CType(GroupByPartyEditor.Parent, TableLayoutPanel).ColumnStyles(5).Width = If(GroupByPartyEditor.Visible, 120, 0)

            ' وضع دليل الحسابات من إعداد الشركة.
            _chartMode = SilaSubLedgerControlService.ChartMode()
            ' A control account is kept only when the permission for its party type passes
            ' CanPickType; if none pass, the form refuses to open.
            _controls = SilaSubLedgerControlService.LoadControls(ConnectionString).
                Where(Function(c) VelratoSubLedgerPickPolicy.CanPickType(SilaSubLedgerControlService.PartyTypePermission(c.PartyType))).ToList()
            If _controls.Count = 0 Then
                Throw New UnauthorizedAccessException("لا توجد حسابات إجمالية مسموح لك بنوع حساباتها التحليلية.")
            End If

            ' Clearing items and setting SelectedIndex or EditValue fire TypeChanged and
            ' ScopeChanged, which return early while this flag is set, so the single load happens
            ' at ReloadParties below.
            _loading = True
            TypeEditor.Properties.Items.Clear()
            TypeEditor.Properties.Items.Add("الكل")
            TypeEditor.Properties.Items.AddRange(SilaSubLedgerControlService.PresentTypeCaptions(_controls))
            TypeEditor.SelectedIndex = 0
            BindControlEditor()
            ' The preselection is ignored when the ID was filtered out, and the picker keeps
            ' whatever BindControlEditor chose.
            If SelectedControlTreeID > 0 AndAlso _controls.Any(Function(c) c.TreeID = SelectedControlTreeID) Then
                ControlEditor.EditValue = SelectedControlTreeID
            End If
            _loading = False

            ' عامل الحقل ShowSarPay هو صلاحية الرصيد في قيود الدفتر.
            If UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("ShowSarPay") AndAlso CDec(OBJ.ToDec(UserDr("ShowSarPay"), Nothing)) = 0 Then
                View.Columns.ColumnByFieldName("Balance").Visible = False
            End If

            ' Runs after _loading is cleared; this is the first load of the grid.
            ReloadParties()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSubLedgerParties.FormShown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the picker is cleared or holds an ID that is not in _controls.
    ''' </summary>
    Private Function SelectedControl() As SilaSubLedgerControl
        If ControlEditor.EditValue Is Nothing OrElse IsDBNull(ControlEditor.EditValue) Then Return Nothing
        Dim id = Convert.ToInt64(ControlEditor.EditValue, CultureInfo.InvariantCulture)
        Return _controls.FirstOrDefault(Function(c) c.TreeID = id)
    End Function

    ''' <summary>
    ''' Item 0 is the "all" entry added first, so any index of 0 or below, including -1 for no
    ''' selection, means every permitted control; otherwise the caption is mapped back to a party
    ''' type.
    ''' </summary>
    Private Function TypeControls() As List(Of SilaSubLedgerControl)
        If TypeEditor.SelectedIndex <= 0 Then Return _controls
        Dim selectedType = SilaSubLedgerControlService.PartyTypeFromCaption(Convert.ToString(TypeEditor.EditValue, CultureInfo.InvariantCulture))
        Return _controls.Where(Function(c) c.PartyType = selectedType).ToList()
    End Function

    Private Sub BindControlEditor()
        Dim scoped = TypeControls()
        ControlEditor.Properties.DataSource = scoped.Select(Function(c) New With {.TreeID = c.TreeID, .DisplayName = c.DisplayName}).ToList()
        ' When the chosen type leaves exactly one control, that control is selected automatically;
        ' otherwise the choice is cleared and the scope widens to every control of the type.
        ControlEditor.EditValue = If(scoped.Count = 1, CType(scoped(0).TreeID, Object), Nothing)
    End Sub

    ''' <summary>
    ''' A selected control wins over the type filter; with no control selected, the scope is all
    ''' controls of the current type.
    ''' </summary>
    Private Function ScopeControls() As List(Of SilaSubLedgerControl)
        Dim selected = SelectedControl()
        Return If(selected IsNot Nothing, New List(Of SilaSubLedgerControl) From {selected}, TypeControls())
    End Function

    ''' <summary>
    ''' keepTreeID picks the row to refocus after reload; 0 means the row focused before the reload.
    ''' </summary>
    Private Sub ReloadParties(Optional keepTreeID As Long = 0)
        If keepTreeID = 0 Then keepTreeID = FocusedTreeID()

        Dim dt As DataTable = Nothing
        ' A ShowHideTree of zero on the user row adds a filter that excludes accounts flagged
        ' HideTree.
        Dim showHideTreeSql As String = If(UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("ShowHideTree") AndAlso CDec(OBJ.ToDec(UserDr("ShowHideTree"), Nothing)) = 0, " AND ISNULL(t.HideTree,0)=0", "")
        Dim treeCostSql As String = ""
        ' The cost-centre filter applies only when the program flag is 1 and the user has a
        ' nonzero TreeCostID. For example, 7 yields " AND (t.TreeCostID=7 OR
        ' t.ChShowInAllTreeCost=1)", formatted invariantly as a plain integer.
        If ProgDr IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("ShowTreeAsTreeCost") AndAlso CDec(OBJ.ToDec(ProgDr("ShowTreeAsTreeCost"), Nothing)) = 1 _
            AndAlso UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("TreeCostID") AndAlso CDec(OBJ.ToDec(UserDr("TreeCostID"), Nothing)) <> 0 Then
            treeCostSql = " AND (t.TreeCostID=" & CLng(OBJ.ToDec(UserDr("TreeCostID"), Nothing)).ToString(CultureInfo.InvariantCulture) & " OR t.ChShowInAllTreeCost=1)"
        End If

        ' One open connection serves every per-control query in the loop.
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            ' Each control gets its own query so every row carries its ControlName and ControlID,
            ' which OpenCard later uses to find the row's control account.
            For Each control In ScopeControls()
                ' Balance is the stored TreeMelsavel at 3 decimals, not a dated balance. LastMove is
                ' the latest document date among entries that are neither deleted nor waiting.
                Dim sql As String =
                    "SELECT t.TreeID, CONVERT(nvarchar(100),t.TreeNum) AS TreeNum, t.TreeName, " &
                    "CONVERT(nvarchar(40),t.MobileNo) AS MobileNo, t.TreeCity, t.TreeGroup, " &
                    "CONVERT(decimal(19,3),ISNULL(t.TreeMelsavel,0)) AS Balance, m.LastMove, " &
                    "@controlName AS ControlName, CONVERT(bigint,@controlID) AS ControlID, " &
                    VelratoPartyLinkService.PartyNameSql("t.TreeID") & " AS PartyName " &
                    "FROM dbo.ViewTree v JOIN dbo.TblTree t ON t.TreeID=v.TreeID " &
                    "OUTER APPLY (SELECT MAX(n.DocumentDate) AS LastMove FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID " &
                    "WHERE q.TreeID=t.TreeID AND q.Del<>1 AND q.DocumentWait<>1) m " &
                    "WHERE " & SilaSubLedgerControlService.PartyScopePredicate(control, _chartMode, "v", "t") & " AND ISNULL(t.Del,0)<>1" & showHideTreeSql & treeCostSql
                ' Accounts with a zero stored balance are left out unless the show-zero checkbox
                ' is ticked.
                If Not ShowZeroEditor.Checked Then sql &= " AND ISNULL(t.TreeMelsavel,0)<>0"
                sql &= " ORDER BY t.TreeNum"

                Using adp As New SqlDataAdapter(sql, cn)
                    ' The control's name and ID are sent as parameters and come back as the
                    ' ControlName and ControlID columns.
                    adp.SelectCommand.Parameters.Add("@controlName", SqlDbType.NVarChar, 400).Value = control.DisplayName
                    adp.SelectCommand.Parameters.Add("@controlID", SqlDbType.BigInt).Value = control.TreeID
                    Dim part As New DataTable("Parties")
                    adp.Fill(part)
                    ' The first control's table becomes the result and later ones are merged into
                    ' it; with an empty scope dt stays Nothing and the grid is given no source.
                    If dt Is Nothing Then
                        dt = part
                    Else
                        dt.Merge(part)
                    End If
                End Using
            Next
        End Using

        Grid.DataSource = dt

        ' «حسب البطاقة» يفعّل التجميع بكيان الطرف للحسابات المربوطة ببطاقة (كل حساب على حدة).
        Dim groupByParty As Boolean = VelratoPartyLinkService.Active() AndAlso GroupByPartyEditor.Checked
        View.Columns.ColumnByFieldName("PartyName").Visible = VelratoPartyLinkService.Active()
        ' A GroupIndex of -1 removes the grouping when the option is off.
        View.Columns.ColumnByFieldName("PartyName").GroupIndex = If(groupByParty, 0, -1)
        If groupByParty Then View.ExpandAllGroups()
        ' عند حصر الشاشة في حساب إجمالي واحد يختفي عمود اسم الحساب الإجمالي.
        View.Columns.ColumnByFieldName("ControlName").Visible = ScopeControls().Count > 1

        ' LocateByValue gives a negative handle when the account is no longer listed, for example
        ' when it was filtered out by the zero-balance rule; focus is then left where the grid put
        ' it.
        If keepTreeID > 0 Then
            Dim handle = View.LocateByValue("TreeID", keepTreeID)
            If handle >= 0 Then
                View.FocusedRowHandle = handle
                View.MakeRowVisible(handle)
            End If
        End If

        ' With no result table the count is 0, which selects the hint about adding the first
        ' account.
        Dim count As Integer = If(dt Is Nothing, 0, dt.Rows.Count)
        SummaryLabel.Text = "الحسابات: " & count.ToString("n0", CultureInfo.CurrentCulture)
        StatusLabel.Text = If(count = 0,
            "لا حسابات تحليلية مطابقة. استعمل «حساب جديد» لإضافة أول حساب تحليلي تحت الحساب الإجمالي.",
            "الرصيد هو رصيد الحساب المحفوظ؛ للأرصدة بتاريخ محدد استعمل تقرير «دفتر الأستاذ المساعد».")
    End Sub

    ''' <summary>
    ''' Returns 0 when no data row is focused; callers treat 0 as "nothing selected", matching
    ''' ReloadParties' default.
    ''' </summary>
    Private Function FocusedTreeID() As Long
        Dim row = View.GetFocusedDataRow()
        If row Is Nothing Then Return 0
        Return Convert.ToInt64(row("TreeID"), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Rebinds the control picker under the guard so its EditValueChanged is ignored, then reloads
    ''' once through ScopeChanged.
    ''' </summary>
    Private Sub TypeChanged(sender As Object, e As EventArgs) Handles TypeEditor.SelectedIndexChanged
        If _loading OrElse _controls Is Nothing OrElse _controls.Count = 0 Then Return
        _loading = True
        Try
            BindControlEditor()
        Finally
            _loading = False
        End Try
        ScopeChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Shared handler for picker and checkbox changes; unlike FormShown, a failure here is reported
    ''' and the form stays open.
    ''' </summary>
    Private Sub ScopeChanged(sender As Object, e As EventArgs) Handles ControlEditor.EditValueChanged, ShowZeroEditor.CheckedChanged, GroupByPartyEditor.CheckedChanged
        If _loading OrElse _controls Is Nothing OrElse _controls.Count = 0 Then Return
        Try
            ReloadParties()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The delete button clears the control choice, which widens the scope to the selected type;
    ''' the resulting EditValueChanged triggers the reload.
    ''' </summary>
    Private Sub ControlEditorButton(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ControlEditor.ButtonClick
        If e.Button.Kind = ButtonPredefines.Delete Then ControlEditor.EditValue = Nothing
    End Sub

#End Region

#Region "Commands"

    Private Sub NewParty(sender As Object, e As EventArgs) Handles BtnNewParty.Click
        ' يعمل دائمًا دون المرور بشاشة دليل الحسابات: الحساب الجديد يُفتح ببطاقته
        ' ورقمه تلقائي، ويُضاف تحت الحساب الإجمالي المختار (أو الوحيد المسموح حين اختيار النوع).
        Try
            ' With no control picked, the type's only control is used if there is exactly one;
            ' otherwise the user is asked to choose first.
            Dim control = SelectedControl()
            If control Is Nothing Then
                Dim scoped = TypeControls()
                If scoped.Count = 1 Then
                    control = scoped(0)
                Else
                    StatusLabel.Text = "اختر الحساب الإجمالي أولًا ثم «حساب جديد»."
                    ControlEditor.Focus()
                    Return
                End If
            End If

            ' The card's entry permission is derived from the control's party type, the same way
            ' OpenCard derives it.
            Dim newCardPermission = SilaSubLedgerControlService.PartyTypePermission(control.PartyType)
            Dim newTreeID As Long
            Using frm = SilaAccountScreens.CreateCard(newCardPermission)
                frm.TempParentTreeID = control.TreeID
                frm.EntryLicensePermission = newCardPermission
                frm.Name = "بطاقة حساب تحليلي"
                frm.Text = "بطاقة حساب تحليلي — " & control.TreeName
                newTreeID = SilaAccountScreens.ShowForCreation(frm, Me)
            End Using
            ' A cancelled creation returns 0, so ReloadParties falls back to keeping the
            ' previously focused row.
            ReloadParties(newTreeID)
            If newTreeID > 0 Then StatusLabel.Text = "أُضيف الحساب التحليلي تحت «" & control.TreeName & "»."
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub OpenCard(sender As Object, e As EventArgs) Handles BtnOpenCard.Click
        Try
            Dim row = View.GetFocusedDataRow()
            If row Is Nothing Then Return
            Dim treeID = Convert.ToInt64(row("TreeID"), CultureInfo.InvariantCulture)
            ' The row's ControlID column, written by the query, identifies which control account
            ' the row was loaded under.
            Dim control = _controls.First(Function(c) c.TreeID = Convert.ToInt64(row("ControlID"), CultureInfo.InvariantCulture))
            Dim permission = SilaSubLedgerControlService.PartyTypePermission(control.PartyType)
            Using form = SilaAccountScreens.CreateCard(permission)
                form.TempParentTreeID = control.TreeID
                form.EntryLicensePermission = permission
                form.Name = "بطاقة حساب تحليلي"
                form.Text = "بطاقة حساب تحليلي — " & control.TreeName
                form.MinimizeBox = False
                ' Runs once the card is shown, so the record is opened after the card's own
                ' loading; ShowAllTree is checked first so the card is not confined to the opened
                ' account.
                AddHandler form.Shown, Sub()
                                           ' التحرير شاشة واحدة لكل الحسابات عبر الشجرة بلا حبس داخل الحساب المفتوح.
                                           form.ShowAllTree.Checked = True
                                           form.OpenArchiveRecord(treeID)
                                       End Sub
                form.ShowDialog(Me)
            End Using
            ' Reloads with the edited account kept focused, since its balance or name may have
            ' changed in the card.
            ReloadParties(treeID)
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub OpenStatement(sender As Object, e As EventArgs) Handles BtnStatement.Click
        Dim treeID = FocusedTreeID()
        If treeID = 0 Then Return
        ' The statement needs its own permission in addition to this screen's permission.
        If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarTreeHaraka", True) Then
            XtraMessageBox.Show(Me, "عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Using form As New FrmTreeHaraka()
            form.SelectedTreeID = treeID
            form.MinimizeBox = False
            form.ShowDialog(Me)
        End Using
    End Sub

    Private Sub OpenUnifiedCard(sender As Object, e As EventArgs) Handles BtnParty.Click
        ' زر «بطاقة الأستاذ المساعد»: يفتح بطاقة الطرف إن كان الحساب مربوطًا وينشئها
        ' مربوطة بهذا الحساب عند الإنشاء.
        Dim treeID = FocusedTreeID()
        If treeID = 0 Then
            StatusLabel.Text = "اختر حسابًا تحليليًا من الشبكة أولًا."
            Return
        End If
        If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarParty", True) Then
            XtraMessageBox.Show(Me, "عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Try
            Using form As New FrmParty()
                form.OpenForAccount(treeID)
                form.MinimizeBox = False
                form.ShowDialog(Me)
            End Using
            ' Reloading picks up a party link created or changed in the card, which affects the
            ' PartyName column.
            ReloadParties(treeID)
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub GridDoubleClick(sender As Object, e As EventArgs) Handles View.DoubleClick
        ' Group rows have negative handles, so double-clicking a party group header does not open
        ' a card.
        If View.FocusedRowHandle >= 0 Then BtnOpenCard.PerformClick()
    End Sub

    Private Sub RefreshParties(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        Try
            ReloadParties()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub ShowError(ex As Exception)
        ' The failure is shown both in the status label as a customer message and in the details
        ' dialog.
        StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
        FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSubLedgerParties.ShowError", Me, ex.Message, MessageBoxIcon.Exclamation, "")
    End Sub

    Private Sub FrmSubLedgerParties_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the form only with no modifier keys and when ShouldClose agrees.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Me.Close()
        End If
    End Sub

#End Region

End Class
