' A desktop "today's work" board for CRM users that loads several activity, party, case and deal
' lists into tabbed grids, plus route, collections and team tabs that load only when first opened.
' The constructor sets tab and button visibility from the user's access flags, and loading starts
' once the form is shown. Each load runs its service query on a background task and hands the
' result back to the UI thread through OnUi, where grids, tab captions and the status label are
' filled. The loading and routeBusy flags stop overlapping loads, and UpdateActions re-syncs the
' toolbar after every load, tab change or focus change.
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmCrmToday
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Internals"
    ''' <summary>
    ''' Shared by every loader and editor call on this form; it is set once in the constructor.
    ''' </summary>
    Private service As SilaCrmService
    ''' <summary>
    ''' True for managers or users with the assign right; it controls both the "assigned by me" tab
    ''' and whether ApplyData binds that tab at all.
    ''' </summary>
    Private canAssign As Boolean

    ''' <summary>
    ''' Base tab titles indexed by BindTab's nameIndex; order must match the indexes 0 to 5 passed
    ''' in ApplyData.
    ''' </summary>
    Private ReadOnly pageNames() As String = {"متابعات اليوم", "المتأخر", "عملاء جدد",
        "طلبات خدمة مفتوحة", "فرص تحتاج خطوة قادمة", "كلفتُ بها"}

    Public Sub New(ByVal s As SilaCrmService)
        InitializeComponent()
        service = s
        ' Access flags are read once, so rights changed while the form is open are not reflected
        ' until it is reopened.
        Dim a = service.GetAccess()
        canAssign = a.IsManager OrElse a.CanAssign
        BtnSettings.Visible = a.IsManager
        BtnAssign.Visible = canAssign
        AssignedPage.PageVisible = canAssign
        Dim b = service.GeneralSettings()
        ' The route tab needs the CRM to be available, visit proof switched on and visit support
        ' reported by the service; all three must hold.
        RoutePage.PageVisible = b.Available AndAlso b.VisitProofEnabled AndAlso service.VisitsAvailable()
        Dim w = a.CanAmounts AndAlso VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts()
        Dim g = True
        Try
            ' DemandPermission reports denial by throwing; only UnauthorizedAccessException is
            ' treated as "not permitted", and any other exception escapes the constructor.
            SilaCrmDesktop.DemandPermission("BarTreeHaraka")
        Catch ex As UnauthorizedAccessException
            g = False
        End Try
        ' Collections need both the amounts right (CRM flag and workspace check) and the
        ' permission checked above.
        CollectionsPage.PageVisible = w AndAlso g
        TeamPage.PageVisible = a.IsManager OrElse a.RoleCode = "Leader"
        RouteDayEdit.DateTime = Date.Today
        ' Data loading waits for Shown so the window handle exists, which OnUi needs before it can
        ' marshal results back.
        AddHandler Shown, Sub() LoadWhenShown()
    End Sub

    ''' <summary>
    ''' Wraps UI actions so any exception, including the "select a record first" error from
    ''' FocusedRow, ends up in the status label and an error dialog instead of crashing the form.
    ''' </summary>
    Private Sub SafeRun(ByVal action As System.Action)
        Try
            action()
        Catch ex As Exception
            StatusLabel.Text = ex.Message
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, NameOf(FrmCrmToday), Me, ex.Message, System.Windows.Forms.MessageBoxIcon.Error, "")
        End Try
    End Sub

    Private Sub OnUi(ByVal action As System.Action)
        ' Background results that arrive after the form closed, or before it has a handle, are
        ' dropped, because BeginInvoke would fail without a live handle.
        If IsDisposed OrElse Not IsHandleCreated Then Return
        Try
            ' BeginInvoke queues the action and returns at once; disposal races between the check
            ' above and this call are swallowed on purpose.
            BeginInvoke(action)
        Catch ex As ObjectDisposedException
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Private Sub LoadData()
        LoadData(False)
    End Sub

    ''' <summary>
    ''' When quiet is False and the form is visible the refresh timer is (re)started; quiet loads
    ''' leave the timer as it is.
    ''' </summary>
    Private Sub LoadData(ByVal quiet As Boolean)
        ' The loading flag is shared with LoadCollections and LoadTeam, so while any of them runs
        ' the others return without doing anything.
        If loading Then Return
        loading = True
        If Not quiet AndAlso IsHandleCreated AndAlso Visible Then RefreshTimer.Start()
        StatusLabel.Text = "يُجهّز عملي اليوم..."
        Task.Run(Sub()
                     Try
                         Dim ds = SilaCrmCustomerFileData.TodayData(service)
                         ' The flag is cleared inside ApplyData on success, or in the failure
                         ' branch below, so each started load clears it exactly once.
                         OnUi(Sub() ApplyData(ds))
                     Catch ex As Exception
                         OnUi(Sub()
                                  StatusLabel.Text = ex.Message
                                  loading = False
                              End Sub)
                     End Try
                 End Sub)
    End Sub

    ''' <summary>
    ''' Expects the data set to contain the Due, Overdue, NewParties, OpenCases and NoNext tables; a
    ''' missing one makes this throw.
    ''' </summary>
    Private Sub ApplyData(ByVal ds As DataSet)
        fileData = ds
        BindTab(DuePage, DueGrid, DueView, ds.Tables("Due"), 0)
        BindTab(OverduePage, OverdueGrid, OverdueView, ds.Tables("Overdue"), 1)
        BindTab(NewPartiesPage, NewPartiesGrid, NewPartiesView, ds.Tables("NewParties"), 2)
        BindTab(OpenCasesPage, OpenCasesGrid, OpenCasesView, ds.Tables("OpenCases"), 3)
        BindTab(NoNextPage, NoNextGrid, NoNextView, ds.Tables("NoNext"), 4)

        If canAssign Then
            ' AssignedByMe may be absent from the data set; an empty table is bound instead so the
            ' tab shows a zero count.
            Dim assigned = If(ds.Tables.Contains("AssignedByMe"), ds.Tables("AssignedByMe"), New DataTable("AssignedByMe"))
            BindTab(AssignedPage, AssignedGrid, AssignedView, assigned, 5)
        End If

        ' Grid formatting and captions are applied only on the first load, so later refreshes keep
        ' any column layout the user changed.
        If Not formatted Then
            formatted = True
            FrmCrmEditor.FormatGrid(DueView, Nothing)
            FrmCrmEditor.FormatGrid(OverdueView, Nothing)
            FrmCrmEditor.FormatGrid(NewPartiesView, Nothing)
            FrmCrmEditor.FormatGrid(OpenCasesView, Nothing)
            FrmCrmEditor.FormatGrid(NoNextView, Nothing)
            FrmCrmEditor.FormatGrid(AssignedView, Nothing)
            ' Caption strings alternate field name and Arabic caption; see FixCaptions for how
            ' they are split.
            FixCaptions(DueView, "Name|الموضوع|PartyName|العميل|ActivityTypeName|نوع المتابعة|DueDate|الموعد|Priority|الأولوية|OwnerName|المسؤول|AssignedByName|كلّف بها")
            FixCaptions(OverdueView, "Name|الموضوع|PartyName|العميل|ActivityTypeName|نوع المتابعة|DueDate|الموعد|Priority|الأولوية|OwnerName|المسؤول|AssignedByName|كلّف بها")
            FixCaptions(NewPartiesView, "Name|الاسم|Phone|الهاتف|SourceName|المصدر|CreatedUtc|تاريخ الإضافة|OwnerName|المسؤول")
            FixCaptions(OpenCasesView, "Name|الموضوع|PartyName|العميل|CategoryName|التصنيف|DueDate|الاستحقاق|OwnerName|المسؤول")
            FixCaptions(NoNextView, "Name|الموضوع|PartyName|العميل|StageName|المرحلة|ResumeDate|موعد الرجوع|OwnerName|المسؤول")
            FixCaptions(AssignedView, "Name|الموضوع|PartyName|العميل|DueDate|الموعد|Priority|الأولوية|OwnerName|المندوب|Acknowledged|استلمها")
        End If
        ' Priority and AssignedByName columns on the Due and Overdue grids are shown only when the
        ' Due table carries a Priority column.
        Dim showPartyCost = ds.Tables("Due").Columns.Contains("Priority")
        ColD_Priority.Visible = showPartyCost
        ColD_AssignedByName.Visible = showPartyCost
        ColO_Priority.Visible = showPartyCost
        ColO_AssignedByName.Visible = showPartyCost
        loading = False
        Dim late = ds.Tables("Overdue").Rows.Count
        ' Counts use the "n0" format, so 1234 rows shows as 1,234 under a culture that groups with
        ' commas.
        StatusLabel.Text = "متابعات اليوم " & ds.Tables("Due").Rows.Count.ToString("n0") &
            " — متأخرة " & late.ToString("n0") & " — طلبات مفتوحة " & ds.Tables("OpenCases").Rows.Count.ToString("n0") &
            " — آخر تحديث " & Date.Now.ToString("HH:mm")
        UpdateActions()
    End Sub

    ''' <summary>
    ''' Binds the table and retitles the tab with its row count, e.g. index 1 with 7 rows gives the
    ''' overdue title followed by " (7)".
    ''' </summary>
    Private Sub BindTab(ByVal page As DevExpress.XtraTab.XtraTabPage, ByVal grid As DevExpress.XtraGrid.GridControl,
                        ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal data As DataTable, ByVal nameIndex As Integer)
        grid.DataSource = data
        page.Text = pageNames(nameIndex) & " (" & data.Rows.Count.ToString("n0") & ")"
    End Sub

    ''' <summary>
    ''' Reads pairs as field, caption, field, caption; the loop stops at Length - 2, so a trailing
    ''' unpaired item is ignored (for "A|x|B" only A is captioned), and field names with no grid
    ''' column are skipped.
    ''' </summary>
    Private Shared Sub FixCaptions(ByVal v As DevExpress.XtraGrid.Views.Grid.GridView, ByVal pairs As String)
        Dim p = pairs.Split("|"c)
        For i = 0 To p.Length - 2 Step 2
            Dim c = v.Columns.ColumnByFieldName(p(i))
            If c IsNot Nothing Then c.Caption = p(i + 1)
        Next
    End Sub

    Private Function ActiveView() As DevExpress.XtraGrid.Views.Grid.GridView
        ' Select Case True takes the first matching page; the Due tab, and any page not listed,
        ' falls through to DueView.
        Select Case True
            Case Tabs.SelectedTabPage Is OverduePage : Return OverdueView
            Case Tabs.SelectedTabPage Is NewPartiesPage : Return NewPartiesView
            Case Tabs.SelectedTabPage Is OpenCasesPage : Return OpenCasesView
            Case Tabs.SelectedTabPage Is NoNextPage : Return NoNextView
            Case Tabs.SelectedTabPage Is AssignedPage : Return AssignedView
            Case Tabs.SelectedTabPage Is RoutePage : Return RouteView
            Case Tabs.SelectedTabPage Is CollectionsPage : Return CollectionsView
            Case Tabs.SelectedTabPage Is TeamPage : Return TeamView
            Case Else : Return DueView
        End Select
    End Function

    ''' <summary>
    ''' Throws rather than returning Nothing so that callers inside SafeRun stop and show the
    ''' "select a record first" message.
    ''' </summary>
    Private Function FocusedRow() As DataRow
        Dim row = ActiveView().GetFocusedDataRow()
        If row Is Nothing Then Throw New InvalidOperationException("اختر سجلًا أولًا")
        Return row
    End Function

    Private Function IsActivityTab() As Boolean
        ' Only these three tabs list activities that can be marked done or postponed.
        Return Tabs.SelectedTabPage Is DuePage OrElse Tabs.SelectedTabPage Is OverduePage OrElse Tabs.SelectedTabPage Is AssignedPage
    End Function

    Private Function IsBaseTab() As Boolean
        Return Tabs.SelectedTabPage IsNot RoutePage AndAlso Tabs.SelectedTabPage IsNot CollectionsPage AndAlso Tabs.SelectedTabPage IsNot TeamPage
    End Function

    Private Function RowCrmPartyId(ByVal row As DataRow) As Long
        ' Rows on the new-parties tab are parties themselves, so their own ID is the party id;
        ' other tabs carry either PartyId or CrmPartyId.
        If Tabs.SelectedTabPage Is NewPartiesPage Then Return CType(row("ID"), Long)
        If row.Table.Columns.Contains("PartyId") Then Return CType(row("PartyId"), Long)
        Return CType(row("CrmPartyId"), Long)
    End Function

    Private Function RowCardPartyId(ByVal row As DataRow) As Long
        ' Needs a CardPartyId column in the row; a null value yields 0, which OpenCustomerFile
        ' reads as "no linked card".
        If Not IsDBNull(row("CardPartyId")) Then Return CType(row("CardPartyId"), Long)
        Return 0
    End Function

    Private Sub UpdateActions()
        Dim v = ActiveView()
        ' hasRow reflects the active view's focused row, so buttons are disabled on an empty grid
        ' or when nothing is focused.
        Dim hasRow = v.GetFocusedDataRow() IsNot Nothing
        Dim activity = IsActivityTab()
        Dim route = Tabs.SelectedTabPage Is RoutePage
        Dim collections = Tabs.SelectedTabPage Is CollectionsPage
        Dim team = Tabs.SelectedTabPage Is TeamPage
        BtnDone.Visible = activity
        BtnPostpone.Visible = activity
        BtnMaps.Visible = route
        BtnPrintRoute.Visible = route
        BtnReminder.Visible = collections
        BtnWhatsApp.Visible = Not team
        BtnOpenFile.Visible = Not team
        BtnDone.Enabled = hasRow AndAlso activity
        BtnPostpone.Enabled = hasRow AndAlso activity
        ' Maps is enabled only for a focused route row that has a latitude; BtnMaps_Click still
        ' checks both coordinates.
        BtnMaps.Enabled = route AndAlso hasRow AndAlso v Is RouteView AndAlso RouteView.GetFocusedDataRow() IsNot Nothing AndAlso Not IsDBNull(RouteView.GetFocusedDataRow()("Lat"))
        ' Printing depends only on the route grid having been bound, not on a focused row.
        BtnPrintRoute.Enabled = route AndAlso RouteGrid.DataSource IsNot Nothing
        BtnReminder.Enabled = collections AndAlso hasRow
        BtnWhatsApp.Enabled = hasRow AndAlso Not team
        BtnOpenFile.Enabled = hasRow AndAlso Not team
    End Sub

    Private Sub OpenEditor(ByVal kind As String, ByVal id As Long)
        ' The editor is modal, and the list is reloaded after it closes whether or not anything
        ' was saved.
        Using dlg As New FrmCrmEditor(service, kind, id, 0, 0, 0, 0)
            dlg.ShowDialog(Me)
        End Using
        LoadData()
    End Sub

    Private Sub NewRecord(ByVal kind As String)
        ' Records other than parties need a party, so when the party list is empty the user is
        ' first made to add one; if none exists after that dialog, nothing is created.
        If kind <> "Party" AndAlso service.List("Party", 0, False, "").Rows.Count = 0 Then
            Using p As New FrmCrmEditor(service, "Party", 0, 0, 0, 0, 0) : p.ShowDialog(Me) : End Using
            If service.List("Party", 0, False, "").Rows.Count = 0 Then Return
        End If
        Using dlg As New FrmCrmEditor(service, kind, 0, 0, 0, 0, 0)
            dlg.ShowDialog(Me)
        End Using
        LoadData()
    End Sub

    Private Sub OpenCustomerFile(ByVal row As DataRow)
        Dim cardId = RowCardPartyId(row)
        ' A positive card id opens the full customer file; otherwise the CRM party editor opens
        ' for the row's party.
        If cardId > 0 Then
            FrmCrmCustomerFile.OpenForParty(Me, cardId)
        Else
            Using dlg As New FrmCrmEditor(service, "Party", RowCrmPartyId(row), 0, 0, 0, 0)
                dlg.ShowDialog(Me)
            End Using
        End If
        LoadData()
    End Sub

    Private Sub Tabs_SelectedPageChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles Tabs.SelectedPageChanged
        ' Extra tabs are loaded lazily on first selection; UpdateActions then swaps the toolbar
        ' for the new tab.
        SafeRun(AddressOf EnsureExtraTabLoaded)
        UpdateActions()
    End Sub

    Private Sub EnsureExtraTabLoaded()
        If service Is Nothing Then Return
        If Tabs.SelectedTabPage Is RoutePage AndAlso RoutePage.PageVisible Then
            ' Each extra tab loads once; later selections reuse its grid until something reloads
            ' it explicitly.
            If Not routeLoaded Then LoadRoute()
        ElseIf Tabs.SelectedTabPage Is CollectionsPage AndAlso CollectionsPage.PageVisible Then
            If Not collectionsLoaded Then LoadCollections()
        ElseIf Tabs.SelectedTabPage Is TeamPage AndAlso TeamPage.PageVisible Then
            If Not teamLoaded Then LoadTeam()
        End If
    End Sub

    ''' <summary>
    ''' Uses routeBusy rather than loading, so a route load can overlap a base-list, collections or
    ''' team load.
    ''' </summary>
    Private Sub LoadRoute(Optional ByVal userNo As Long = 0)
        If routeBusy OrElse Not RoutePage.PageVisible Then Return
        routeBusy = True
        ' An empty or null day editor falls back to today; only the date part is sent to the
        ' service.
        Dim requestedDay As Date = If(RouteDayEdit.EditValue Is Nothing OrElse IsDBNull(RouteDayEdit.EditValue), Date.Today, RouteDayEdit.DateTime.Date)
        ' Captured before the task starts so the decision to fetch users is made on the UI thread.
        Dim needsUsers = Not routeUsersLoaded
        ' User precedence: the argument, then the user left by a team-board double-click (used
        ' once), then the lookup's current value, then the first listed user.
        If userNo <= 0 Then
            userNo = pendingRouteUser
            pendingRouteUser = 0
        End If
        ' A value that does not parse leaves userNo as it was, and the first listed user may then
        ' be chosen below.
        If userNo <= 0 AndAlso RouteUserEdit.EditValue IsNot Nothing Then Long.TryParse(Convert.ToString(RouteUserEdit.EditValue), userNo)
        StatusLabel.Text = "يُجهّز خط السير..."
        Task.Run(Sub()
            Try
                Dim dayData = service.Route(userNo, requestedDay)
                ' The user list is fetched only until the lookup has been filled once.
                Dim teams = If(needsUsers, service.RouteUsers(), Nothing)
                OnUi(Sub()
                    RouteDayEdit.DateTime = requestedDay
                    ConfigureRouteLookup()
                    If teams IsNot Nothing Then
                        RouteUserEdit.Properties.DataSource = teams
                        routeUsersLoaded = True
                        ' With no user chosen yet, the first user in the freshly loaded list
                        ' becomes the route owner.
                        If userNo <= 0 AndAlso teams.Rows.Count > 0 Then userNo = CType(teams.Rows(0)("ID"), Long)
                    End If
                    ' userNo here is the value the lambda captured and may have been updated
                    ' above; a zero or negative value leaves the lookup untouched.
                    If userNo > 0 Then RouteUserEdit.EditValue = userNo
                    FillRoute(dayData)
                    routeBusy = False
                    StatusLabel.Text = "خط سير " & RouteUserName() & " — " & RouteView.RowCount.ToString("n0") & " زيارة"
                End Sub)
            Catch ex As Exception
                OnUi(Sub()
                    routeBusy = False
                    ' LoadRoute is passed as the retry action for the failure handler.
                    CommandFailed(ex, "تعذر تحميل خط السير.", AddressOf LoadRoute)
                End Sub)
            End Try
        End Sub)
    End Sub

    ''' <summary>
    ''' Runs on every route load, so the lookup's columns and buttons are rebuilt from scratch each
    ''' time rather than added to.
    ''' </summary>
    Private Sub ConfigureRouteLookup()
        RouteUserEdit.Properties.ValueMember = "ID"
        RouteUserEdit.Properties.DisplayMember = "Name"
        RouteUserEdit.Properties.Columns.Clear()
        RouteUserEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Name", "الاسم"))
        RouteUserEdit.Properties.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoSuggest
        RouteUserEdit.Properties.Buttons.Clear()
        RouteUserEdit.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down))
    End Sub

    Private Function RouteUserName() As String
        Dim text = RouteUserEdit.Text
        Return If(String.IsNullOrWhiteSpace(text), "المندوب", text.Trim())
    End Function

    ''' <summary>
    ''' Counts visits whose MatchText equals the matched label, visits whose MatchText starts with
    ''' the far label, and sums Minutes over non-null rows; e.g. minutes 10, null and 25 give 35. A
    ''' null MatchText becomes an empty string and falls in neither count.
    ''' </summary>
    Private Shared Function RouteSummaryText(ByVal route As DataTable) As String
        Dim visits = route.Rows.Count
        Dim matches = route.AsEnumerable().Count(Function(r) Convert.ToString(r("MatchText")) = "مطابق")
        Dim farVisits = route.AsEnumerable().Count(Function(r) Convert.ToString(r("MatchText")).StartsWith("بعيد", StringComparison.Ordinal))
        Dim minutes = route.AsEnumerable().Where(Function(r) Not r.IsNull("Minutes")).Sum(Function(r) Convert.ToInt32(r("Minutes"), Globalization.CultureInfo.InvariantCulture))
        Return visits.ToString("n0") & " زيارة • " & matches.ToString("n0") & " مطابقة • " & farVisits.ToString("n0") & " بعيدة • المدة " & minutes.ToString("n0") & " دقيقة"
    End Function

    Private Sub LoadCollections()
        If loading Then Return
        loading = True
        StatusLabel.Text = "يُجهّز الاستحقاقات..."
        Task.Run(Sub()
                     Try
                         ' Stays 0 when there is no user row or it lacks TreeCostID, and 0 is then
                         ' passed to the collections query.
                         Dim costId As Long = 0
                         If TelvaBexModule.UserDr IsNot Nothing AndAlso
                            TelvaBexModule.UserDr.Table.Columns.Contains("TreeCostID") Then
                             costId = CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("TreeCostID"), Nothing))
                        End If
                        Dim data = service.Collections(costId)
                        OnUi(Sub()
                                 loading = False
                                 CollectionsGrid.DataSource = data
                                 collectionsLoaded = True
                                 StatusLabel.Text = "فواتير مستحقة — " & CollectionsView.RowCount.ToString("n0")
                                 UpdateActions()
                             End Sub)
                     Catch ex As Exception
                         OnUi(Sub()
                                  loading = False
                                  CommandFailed(ex, "تعذر تحميل الاستحقاقات.", AddressOf LoadCollections)
                              End Sub)
                     End Try
                 End Sub)
    End Sub

    ''' <summary>
    ''' Shares the loading flag with LoadData, so selecting the team tab during a base refresh does
    ''' nothing and the tab stays unloaded until it is reselected.
    ''' </summary>
    Private Sub LoadTeam()
        If loading Then Return
        loading = True
        StatusLabel.Text = "يُجهّز لوحة الفريق..."
        Task.Run(Sub()
                     Try
                         Dim data = service.TeamBoard()
                         OnUi(Sub()
                                  loading = False
                                  TeamGrid.DataSource = data
                                  teamLoaded = True
                                  StatusLabel.Text = "لوحة الفريق — " & TeamView.RowCount.ToString("n0") & " مندوب"
                                  UpdateActions()
                              End Sub)
                     Catch ex As Exception
                         OnUi(Sub()
                                  loading = False
                                  CommandFailed(ex, "تعذر تحميل لوحة الفريق.", AddressOf LoadTeam)
                              End Sub)
                     End Try
                 End Sub)
    End Sub

    Private Sub FormatExtraGrid(ByVal v As DevExpress.XtraGrid.Views.Grid.GridView)
        VelratoWorkspaceThemeHelper.ApplyGrid(v)
        v.Appearance.Row.Font = New Font("Segoe UI", 10)
        v.Appearance.HeaderPanel.Font = New Font("Segoe UI", 10)
        v.OptionsView.ColumnAutoWidth = True
        ' The display-text handlers are attached only once; attaching them on each call would run
        ' them several times per cell.
        If Not extraFormatted Then
            extraFormatted = True
            AddHandler TeamView.CustomColumnDisplayText,
                Sub(sender, e)
                    If e.Column.FieldName = "LastActivityUtc" AndAlso e.Value IsNot Nothing AndAlso Not IsDBNull(e.Value) AndAlso TypeOf e.Value Is Date Then
                        ' Stored values are treated as UTC and shown in local time, e.g.
                        ' 2024-01-05 09:00 UTC appears as 12:00 on a UTC+3 machine.
                        e.DisplayText = DateTime.SpecifyKind(CDate(e.Value), DateTimeKind.Utc).ToLocalTime().ToString("yyyy/MM/dd HH:mm")
                    End If
                End Sub
            AddHandler RouteView.CustomColumnDisplayText,
                Sub(sender, e)
                    If e.Column.FieldName = "HasPhoto" Then
                        Dim c = Convert.ToInt32(e.Value)
                        ' Zero shows as a dash and any other count as "yes".
                        e.DisplayText = If(c = 0, "—", "نعم")
                    End If
                End Sub
        End If
        ' UserNo is hidden but kept in the grid because the team double-click reads it.
        If v Is TeamView AndAlso TeamView.Columns.ColumnByFieldName("UserNo") IsNot Nothing Then
            TeamView.Columns.ColumnByFieldName("UserNo").Visible = False
        End If
    End Sub
#End Region

#Region "Handlers"
    ''' <summary>
    ''' One handler for all nine views keeps the toolbar in step with whichever row has focus.
    ''' </summary>
    Private Sub Views_FocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) _
        Handles DueView.FocusedRowChanged, OverdueView.FocusedRowChanged, NewPartiesView.FocusedRowChanged, OpenCasesView.FocusedRowChanged,
            NoNextView.FocusedRowChanged, AssignedView.FocusedRowChanged, RouteView.FocusedRowChanged, CollectionsView.FocusedRowChanged, TeamView.FocusedRowChanged
        UpdateActions()
    End Sub

    Private Sub DueView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DueView.DoubleClick
        SafeRun(Sub() OpenEditor("Activity", CLng(FocusedRow()("ID"))))
    End Sub

    Private Sub OverdueView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles OverdueView.DoubleClick
        SafeRun(Sub() OpenEditor("Activity", CLng(FocusedRow()("ID"))))
    End Sub

    Private Sub NewPartiesView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewPartiesView.DoubleClick
        SafeRun(Sub() OpenEditor("Party", CLng(FocusedRow()("ID"))))
    End Sub

    Private Sub OpenCasesView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenCasesView.DoubleClick
        SafeRun(Sub() OpenEditor("Case", CLng(FocusedRow()("ID"))))
    End Sub

    Private Sub NoNextView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NoNextView.DoubleClick
        SafeRun(Sub() OpenEditor("Deal", CLng(FocusedRow()("ID"))))
    End Sub

    Private Sub AssignedView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AssignedView.DoubleClick
        SafeRun(Sub() OpenEditor("Activity", CLng(FocusedRow()("ID"))))
    End Sub

    Private Sub RouteView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RouteView.DoubleClick
        ' Route rows are visits, so the editor is opened with the activity they point to
        ' (ActivityId) rather than the row's own id.
        SafeRun(Sub() OpenEditor("Activity", CLng(FocusedRow()("ActivityId"))))
    End Sub

    Private Sub CollectionsView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CollectionsView.DoubleClick
        SafeRun(Sub() OpenCustomerFile(FocusedRow()))
    End Sub

    Private Sub TeamView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TeamView.DoubleClick
        SafeRun(Sub()
                    Dim row = FocusedRow()
                    ' The chosen user is left in pendingRouteUser for LoadRoute to use once; if
                    ' the route tab has already loaded, switching tabs does not reload it, and the
                    ' pending user waits for the next LoadRoute.
                    pendingRouteUser = CLng(row("UserNo"))
                    Tabs.SelectedTabPage = RoutePage
                End Sub)
    End Sub
#End Region

#Region "Tabs data"
    Private Sub CollectionsView_RowStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles CollectionsView.RowStyle
        ' Any row with a DaysLate value is painted in the skin's critical colour; null means not
        ' late.
        Dim row = CollectionsView.GetDataRow(e.RowHandle)
        If row IsNot Nothing AndAlso Not row.IsNull("DaysLate") Then
            e.Appearance.ForeColor = DXSkinColors.ForeColors.Critical
            e.Appearance.Options.UseForeColor = True
        End If
    End Sub

    Private Sub BtnRouteShow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnRouteShow.Click
        ' Passing 0 makes LoadRoute take the pending or selected user, and it reloads even when
        ' the tab was loaded before.
        SafeRun(Sub() LoadRoute(0))
    End Sub

    Private Sub BtnMaps_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnMaps.Click
        SafeRun(Sub()
                    Dim row = FocusedRow()
                    If IsDBNull(row("Lat")) OrElse IsDBNull(row("Lng")) Then
                        StatusLabel.Text = "لا توجد إحداثيات لهذه الزيارة؛ الوصول سُجّل بلا موقع."
                        Return
                    End If
                    ' Coordinates use invariant culture with up to six decimals, so 24.12345678
                    ' becomes 24.123457 and the separator is always a dot; the search link is
                    ' handed to Process.Start to open Google Maps.
                    Process.Start("https://www.google.com/maps/search/?api=1&query=" &
                                  CDec(row("Lat")).ToString("0.######", Globalization.CultureInfo.InvariantCulture) & "," &
                                  CDec(row("Lng")).ToString("0.######", Globalization.CultureInfo.InvariantCulture))
                    StatusLabel.Text = "فُتح موقع زيارة العميل في خرائط جوجل."
                End Sub)
    End Sub
#End Region

End Class
