' Provides a tabbed settings window for the CRM: general options, ordered lookup lists (stages,
' sources, activity types, lost reasons, categories, tags, templates), custom fields, and user
' access. The selected tab page decides everything. CurrentKind, CurrentLookupKind and CurrentView
' map it to a record kind, a lookup kind and a grid view. UpdateForTab then sets which buttons are
' visible, and LoadCurrentTab fills that grid from the shared SilaCrmService. Every user action
' runs through SafeRun, which turns exceptions into a status-bar message and an error dialog. Each
' add, edit, archive, reorder or access change ends with LoadCurrentTab, so the grid always shows
' what was just stored.
Partial Public Class FrmCrmSettings
    Private ReadOnly service As SilaCrmService
    ''' <summary>
    ''' One lookup editor is shared by the users grid. It shows the team Name for the numeric TeamId
    ''' stored in each row, and shows the placeholder text when no team matches.
    ''' </summary>
    Private ReadOnly teamLookup As New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    ''' <summary>
    ''' A single read-only check editor is reused by all six permission columns, so flags can be
    ''' seen in the grid but changed only through the access dialog.
    ''' </summary>
    Private ReadOnly flagsCheck As New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit

    Public Sub New(ByVal s As SilaCrmService)
        InitializeComponent()
        service = s
        teamLookup.ValueMember = "ID"
        teamLookup.DisplayMember = "Name"
        teamLookup.NullText = "غير محدد"
        teamLookup.DataSource = SilaCrmDesktop.ReferenceData(service, "TeamId", 0)
        UsersGrid.RepositoryItems.Add(teamLookup)
        ColUsr_TeamId.ColumnEdit = teamLookup
        flagsCheck.ReadOnly = True
        UsersGrid.RepositoryItems.Add(flagsCheck)
        ColUsr_CanAmounts.ColumnEdit = flagsCheck
        ColUsr_CanExport.ColumnEdit = flagsCheck
        ColUsr_CanSend.ColumnEdit = flagsCheck
        ColUsr_CanArchive.ColumnEdit = flagsCheck
        ColUsr_CanAssign.ColumnEdit = flagsCheck
        ColUsr_Enabled.ColumnEdit = flagsCheck
        ' UpdateForTab runs before the form is shown, so the buttons match the opening tab. Data
        ' loading waits for the Shown event, which means a failed query surfaces through SafeRun
        ' with the form already visible.
        VelratoCrmUi.Attach(Me, Nothing)
        UpdateForTab()
        AddHandler Shown, Sub() SafeRun(AddressOf LoadCurrentTab)
    End Sub

    ''' <summary>
    ''' A concurrency conflict only updates the status label, because another user saved the row
    ''' first and a reload is enough to recover. Any other exception also opens the detailed error
    ''' dialog. Nothing is rethrown, so callers always continue after SafeRun.
    ''' </summary>
    Private Sub SafeRun(ByVal action As Action)
        Try
            action()
        Catch ex As DBConcurrencyException
            StatusLabel.Text = ex.Message
        Catch ex As Exception
            StatusLabel.Text = ex.Message
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmCrmSettings",
                Me,
                ex.Message,
                MessageBoxIcon.Error,
                "")
        End Try
    End Sub

    ''' <summary>
    ''' Any page that is not General, Fields or Team, including each lookup page, is treated as
    ''' "Lookup". New lookup pages therefore only need entries in CurrentLookupKind and CurrentView.
    ''' </summary>
    Private Function CurrentKind() As String
        If Tabs.SelectedTabPage Is GeneralPage Then Return "General"
        If Tabs.SelectedTabPage Is FieldsPage Then Return "Field"
        If Tabs.SelectedTabPage Is TeamPage Then Return "Access"
        Return "Lookup"
    End Function

    ''' <summary>
    ''' The returned value becomes both the DataView row filter and the Kind written into new
    ''' records, so it must equal the Kind values stored in the database. An empty result means the
    ''' current page is not a lookup page.
    ''' </summary>
    Private Function CurrentLookupKind() As String
        If Tabs.SelectedTabPage Is StagesPage Then Return "Stage"
        If Tabs.SelectedTabPage Is SourcesPage Then Return "Source"
        If Tabs.SelectedTabPage Is ActivitiesPage Then Return "Activity"
        If Tabs.SelectedTabPage Is LostReasonsPage Then Return "LostReason"
        If Tabs.SelectedTabPage Is CategoriesPage Then Return "Category"
        If Tabs.SelectedTabPage Is TagsPage Then Return "DealTag"
        If Tabs.SelectedTabPage Is TemplatesPage Then Return "Template"
        Return ""
    End Function

    ''' <summary>
    ''' The Team page and the General page both fall through to UsersView. On the General page the
    ''' result is never used, because the edit and archive buttons are hidden there.
    ''' </summary>
    Private Function CurrentView() As DevExpress.XtraGrid.Views.Grid.GridView
        If Tabs.SelectedTabPage Is StagesPage Then Return StagesView
        If Tabs.SelectedTabPage Is SourcesPage Then Return SourcesView
        If Tabs.SelectedTabPage Is ActivitiesPage Then Return ActivityTypesView
        If Tabs.SelectedTabPage Is LostReasonsPage Then Return LostReasonsView
        If Tabs.SelectedTabPage Is CategoriesPage Then Return CategoriesView
        If Tabs.SelectedTabPage Is TagsPage Then Return TagsView
        If Tabs.SelectedTabPage Is TemplatesPage Then Return TemplatesView
        If Tabs.SelectedTabPage Is FieldsPage Then Return FieldsView
        Return UsersView
    End Function

    ''' <summary>
    ''' Up and Down buttons exist only for stages because only stages have an order that the user
    ''' controls. Archiving is offered for lookups and fields, but not for users or general
    ''' settings.
    ''' </summary>
    Private Sub UpdateForTab()
        Dim kind = CurrentKind()
        BtnSaveGeneral.Visible = kind = "General"
        BtnAdd.Visible = kind <> "General"
        BtnEdit.Visible = kind <> "General"
        BtnUp.Visible = Tabs.SelectedTabPage Is StagesPage
        BtnDown.Visible = Tabs.SelectedTabPage Is StagesPage
        BtnArchive.Visible = kind = "Lookup" OrElse kind = "Field"
        ShowArchivedCheck.Visible = BtnArchive.Visible
        StatusLabel.Text = TabSentence()
    End Sub

    Private Function TabSentence() As String
        If Tabs.SelectedTabPage Is GeneralPage Then Return "إعدادات علاقات العملاء العامة: تنبيه الفرص بلا خطوة، إثبات الزيارة من الهاتف، وأيام الائتمان."
        If Tabs.SelectedTabPage Is StagesPage Then Return "المراحل تظهر أعمدة في لوح الفرص من اليمين لليسار؛ رتبها بزرّي «أعلى» و«أسفل»."
        If Tabs.SelectedTabPage Is SourcesPage Then Return "من أين جاء العميل: إعلان أو توصية أو اتصال — المصادر تظهر في تحليل الفرص."
        If Tabs.SelectedTabPage Is ActivitiesPage Then Return "أنواع خطوات العمل اليومي مثل اتصال وزيارة ورسالة، تُستخدم في المتابعات."
        If Tabs.SelectedTabPage Is LostReasonsPage Then Return "تُوثق عند إغلاق الفرصة خاسرة ليعرف الفريق لماذا تُفقد الفرص."
        If Tabs.SelectedTabPage Is CategoriesPage Then Return "تصنيفات طلبات خدمة العملاء مثل صيانة وتركيب واستفسار."
        If Tabs.SelectedTabPage Is TagsPage Then Return "وسوم ملونة تظهر على بطاقة الفرصة في اللوح للتمييز السريع."
        If Tabs.SelectedTabPage Is TemplatesPage Then Return "قوالب رسائل واتساب جاهزة؛ الرموز أسفل القائمة تُستبدل تلقائيًا ببيانات العميل عند الإرسال."
        If Tabs.SelectedTabPage Is FieldsPage Then Return "حقل تضيفه إلى بطاقات العملاء والفرص والمتابعات وطلبات الخدمة حسب طبيعة عملك."
        Return "أضف مستخدمي سيلا وحدد فريق كل موظف ودوره وصلاحياته في علاقات العملاء."
    End Function

    ''' <summary>
    ''' All lookup kinds share one table. It is fetched once, then narrowed on the client by Kind
    ''' and sorted by SortOrder, with ID as a tie-breaker so rows with equal SortOrder keep a stable
    ''' order. The archived checkbox is passed to the service, which decides whether archived rows
    ''' are included.
    ''' </summary>
    Private Sub LoadCurrentTab()
        Select Case CurrentKind()
            Case "General" : LoadGeneral()
            Case "Lookup"
                Dim all = service.List("Lookup", 0, ShowArchivedCheck.Checked, "")
                all.DefaultView.RowFilter = "Kind='" & CurrentLookupKind() & "'"
                all.DefaultView.Sort = "SortOrder ASC, ID ASC"
                CurrentView.GridControl.DataSource = all.DefaultView
            Case "Field" : CurrentView.GridControl.DataSource = service.List("Field", 0, ShowArchivedCheck.Checked, "")
            Case "Access" : CurrentView.GridControl.DataSource = service.Users()
        End Select
        ' The Archived column is visible only while archived rows are being listed and the current
        ' tab is not the users tab. With the checkbox cleared, every listed row is active and the
        ' column would add nothing.
        Dim hideArchiveColumn = ShowArchivedCheck.Checked AndAlso CurrentKind() <> "Access"
        For Each view In {StagesView, SourcesView, ActivityTypesView, LostReasonsView,
                          CategoriesView, TagsView, TemplatesView, FieldsView}
            Dim archiveColumn = view.Columns.ColumnByFieldName("Archived")
            If archiveColumn IsNot Nothing Then archiveColumn.Visible = hideArchiveColumn
        Next
        StatusLabel.Text = TabSentence()
    End Sub

    ''' <summary>
    ''' Throws instead of returning Nothing, so edit, archive and move calls abort inside SafeRun
    ''' with the message shown to the user, rather than failing later on a null row.
    ''' </summary>
    Private Function FocusedRow() As DataRow
        Dim r = CurrentView.GetFocusedDataRow
        If r Is Nothing Then Throw New InvalidOperationException("اختر سجلًا أولًا")
        Return r
    End Function

    ''' <summary>
    ''' The stored values are copied into the editors only after the availability check. On an older
    ''' database the editors keep their designer defaults and stay disabled.
    ''' </summary>
    Private Sub LoadGeneral()
        Dim settings As VelratoCrmGeneralSettings = service.GeneralSettings()
        ' ضبط الإعدادات في قاعدة بيانات قديمة لا يضيع بلا إنذار: الحقول تُعطَّل والحفظ يُوقَف
        Dim available As Boolean = settings.Available
        StaleDaysSpin.Enabled = available
        VisitProofCheck.Enabled = available
        MatchMetersSpin.Enabled = available
        CreditDaysSpin.Enabled = available
        BtnSaveGeneral.Enabled = available
        GeneralHint.Text = If(available, "القيمة 0 تعطّل الإعداد: 0 أيام بلا تنبيه، و0 يوم ائتمان = بلا موعد محدد.", "حدّث قاعدة البيانات لتفعيل هذه الإعدادات.")
        If Not available Then Return
        StaleDaysSpin.Value = settings.StaleDealDays
        VisitProofCheck.Checked = settings.VisitProofEnabled
        MatchMetersSpin.Value = settings.VisitMatchMeters
        CreditDaysSpin.Value = settings.DefaultCreditDays
    End Sub

    ''' <summary>
    ''' Spin values are converted to Integer before saving. The settings are then reloaded, so the
    ''' editors show what the service actually stored rather than what was typed.
    ''' </summary>
    Private Sub BtnSaveGeneral_Click(sender As System.Object, e As System.EventArgs) Handles BtnSaveGeneral.Click
        SafeRun(Sub()
                    service.SaveGeneralSettings(CInt(StaleDaysSpin.Value), VisitProofCheck.Checked, CInt(MatchMetersSpin.Value), CInt(CreditDaysSpin.Value))
                    LoadGeneral()
                    StatusLabel.Text = "حُفظت الإعدادات العامة لعلاقات العملاء."
                End Sub)
    End Sub

    ''' <summary>
    ''' A new record is opened with ID 0 and the current lookup kind pre-filled. The color defaults
    ''' to the Primary key so a tag or stage always has a color.
    ''' </summary>
    Private Sub AddRecord()
        Select Case CurrentKind()
            Case "Lookup"
                Using form As New FrmCrmEditor(service, "Lookup", 0, 0, 0, 0, 0)
                    form.InitialValues("Kind") = CurrentLookupKind()
                    form.InitialValues("ColorKey") = "Primary"
                    If Tabs.SelectedTabPage Is StagesPage Then
                        ' الترتيب يأتي آخر القائمة افتراضيًا، ثم يُضبط من زرّي أعلى/أسفل
                        form.InitialValues("SortOrder") = (StagesView.DataRowCount + 1) * 10
                    End If
                    form.ShowDialog(Me)
                End Using
            Case "Field"
                Using form As New FrmCrmEditor(service, "Field", 0, 0, 0, 0, 0)
                    form.ShowDialog(Me)
                End Using
            Case "Access"
                EditAccess(Nothing)
        End Select
        ' Reloads even if the editor was cancelled. This keeps the grid in step with the database
        ' in either case.
        LoadCurrentTab()
    End Sub

    ''' <summary>
    ''' Lookups and fields reuse the generic editor, using the focused row's ID and the tab's kind.
    ''' Users go to the access dialog with the focused row, so that dialog runs in edit mode.
    ''' </summary>
    Private Sub EditCurrent()
        Select Case CurrentKind()
            Case "Lookup", "Field"
                Dim row = FocusedRow()
                Using form As New FrmCrmEditor(service, CurrentKind(), CLng(row("ID")), 0, 0, 0, 0)
                    form.ShowDialog(Me)
                End Using
            Case "Access" : EditAccess(FocusedRow())
        End Select
        LoadCurrentTab()
    End Sub

    '-------------------- Archive / reorder --------------------

    Private Sub ArchiveCurrent()
        Select Case CurrentKind()
            Case "Lookup", "Field"
                Dim row = FocusedRow()
                ' Sends only the Archived flag together with the row's RowVersion. If someone else
                ' changed the row since it was loaded, the save can fail with the concurrency
                ' handling in SafeRun instead of overwriting their change.
                service.Save(CurrentKind, CLng(row("ID")), DirectCast(row("RowVersion"), Byte()), New Dictionary(Of String, Object) From {{"Archived", True}}, Nothing)
                LoadCurrentTab()
                StatusLabel.Text = "أُرشف السجل وبقي محفوظًا في التقارير.فعّل «عرض المؤرشف» لرؤيته، وافتحه لإلغاء الأرشفة."
        End Select
    End Sub

    ' تبديل مكان المرحلة المحددة مع جارتها في الترتيب، ثم حفظ الترتيب كاملًا
    Private Sub MoveStage(ByVal offset As Integer)
        ' The list is rebuilt from the grid's own DataTable, which therefore must have been loaded
        ' by the Lookup branch of LoadCurrentTab. Only active stages take part in the move.
        Dim row = FocusedRow()
        Dim id As Long = CLng(row("ID"))
        Dim table As DataTable = DirectCast(StagesGrid.DataSource, DataView).Table
        Dim stages As List(Of DataRow) = table.Select("Kind='Stage' AND Archived=False", "SortOrder ASC, ID ASC").ToList()
        Dim index As Integer = stages.FindIndex(Function(r) CLng(r("ID")) = id)
        Dim target = index + offset
        ' Nothing happens when the focused row is not an active stage (for example an archived row
        ' while archived rows are shown) or when the move would go past either end.
        If index < 0 OrElse target < 0 OrElse target >= stages.Count Then Return
        Dim moving As DataRow = stages(index)
        stages.RemoveAt(index)
        ' Example: stages A, B, C with B focused and offset −1 gives index 1 and target 0. The
        ' list becomes B, A, C.
        stages.Insert(target, moving)
        ' Clone copies only the schema, and ImportRow copies each row in the new sequence. The
        ' service therefore receives every active stage in the intended order, without the
        ' archived rows or the other lookup kinds held in the same table.
        Dim reordered As DataTable = table.Clone()
        For Each r In stages
            reordered.ImportRow(r)
        Next
        service.ReorderStages(reordered)
        LoadCurrentTab()
        StatusLabel.Text = "حُدّث ترتيب المراحل؛ سيظهر الترتيب الجديد في لوح الفرص من اليمين لليسار."
    End Sub

    Private Sub EditAccess(ByVal r As DataRow)
        ' The manager check runs before any controls are built, so non-managers get the SafeRun
        ' message and no dialog appears.
        If Not service.GetAccess().IsManager Then Throw New UnauthorizedAccessException("إدارة المستخدمين للمدير")
        Using form As New DevExpress.XtraEditors.XtraForm()
            form.Text = "صلاحيات علاقات العملاء"
            form.Size = New Size(480, 520)
            form.StartPosition = FormStartPosition.CenterParent
            form.RightToLeft = RightToLeft.Yes
            form.RightToLeftLayout = True
            ' The dialog is built in code as a two-column grid, with a fixed 150-pixel label
            ' column and an input column that takes the remaining width.
            Dim layoutTable As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(16)}
            layoutTable.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150.0F))
            layoutTable.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
            Dim userEdit As New DevExpress.XtraEditors.LookUpEdit()
            Dim teamEdit As New DevExpress.XtraEditors.LookUpEdit()
            Dim roleEdit As New DevExpress.XtraEditors.ComboBoxEdit()
            userEdit.Properties.DataSource = service.UserCandidates()
            userEdit.Properties.ValueMember = "ID"
            userEdit.Properties.DisplayMember = "Name"
            userEdit.Properties.NullText = "اختر مستخدم سيلا"
            userEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Name", "المستخدم"))
            ' Teams come from the same lookup table as other kinds, filtered to Kind Team.
            ' Archived teams are excluded because the archived flag is False. ToTable turns the
            ' filter into a detached copy.
            Dim teams As DataTable = service.List("Lookup", 0, False, "")
            teams.DefaultView.RowFilter = "Kind='Team'"
            teamEdit.Properties.DataSource = teams.DefaultView.ToTable()
            teamEdit.Properties.ValueMember = "ID"
            teamEdit.Properties.DisplayMember = "Name"
            teamEdit.Properties.NullText = "اختر الفريق"
            teamEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Name", "الفريق"))
            ' The three Arabic role labels are kept by position in step with the stored codes
            ' Employee, Leader and Manager. Changing one list without the other assigns the wrong
            ' role.
            roleEdit.Properties.Items.AddRange(New Object() {"موظف", "قائد فريق", "مدير"})
            roleEdit.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
            roleEdit.SelectedIndex = 0
            Dim flags As New Dictionary(Of String, DevExpress.XtraEditors.CheckEdit)
            ' Each call adds a new 38-pixel row. The label goes in column 0 and the control in
            ' column 1, so rows appear in the order of the calls.
            Dim addRow As Action(Of String, Control) = Sub(label, control)
                                                           Dim rowIndex As Integer = layoutTable.RowCount
                                                           layoutTable.RowCount += 1
                                                           layoutTable.RowStyles.Add(New RowStyle(SizeType.Absolute, 38.0F))
                                                           control.Dock = DockStyle.Fill
                                                           layoutTable.Controls.Add(New DevExpress.XtraEditors.LabelControl With {.Text = label, .Dock = DockStyle.Fill}, 0, rowIndex)
                                                           layoutTable.Controls.Add(control, 1, rowIndex)
                                                       End Sub
            addRow.Invoke("المستخدم", userEdit)
            addRow.Invoke("الفريق", teamEdit)
            addRow.Invoke("الدور", roleEdit)
            For Each flag In New String() {"CanAmounts", "CanExport", "CanSend", "CanArchive", "CanAssign", "Enabled"}
                Dim check As New DevExpress.XtraEditors.CheckEdit()
                check.Text = "مسموح"
                ' A new user starts with only Enabled checked and every other permission cleared.
                ' An existing user's flags are read from the row's matching columns.
                check.Checked = If(r Is Nothing, flag = "Enabled", CBool(r(flag)))
                flags(flag) = check
                addRow.Invoke(FrmCrmEditor.Caption(flag), check)
            Next
            If r IsNot Nothing Then
                userEdit.EditValue = r("UserNo")
                ' The user cannot be changed while editing, because the save is keyed on UserNo
                ' and changing it would target a different user.
                userEdit.Enabled = False
                teamEdit.EditValue = r("TeamId")
                roleEdit.SelectedIndex = Array.IndexOf(New String() {"Employee", "Leader", "Manager"}, CStr(r("RoleCode")))
            End If
            Dim save As New DevExpress.XtraEditors.SimpleButton With {.Text = "حفظ", .Dock = DockStyle.Bottom, .Height = 36}
            VelratoCrmUi.StyleButton(save, "Save", True)
            form.Controls.Add(layoutTable)
            form.Controls.Add(save)
            VelratoCrmUi.Attach(form, Nothing)
            ' The handler runs inside SafeRun, so validation or save errors show a message and
            ' leave the dialog open with its values. Only a successful save closes it.
            AddHandler save.Click, Sub()
                                        SafeRun(Sub()
                                                    If userEdit.EditValue Is Nothing OrElse teamEdit.EditValue Is Nothing Then Throw New ArgumentException("اختر المستخدم والفريق")
                                                    Dim access As New SilaCrmAccess With {
                                                        .TeamId = CLng(teamEdit.EditValue),
                                                        .RoleCode = {"Employee", "Leader", "Manager"}(roleEdit.SelectedIndex),
                                                        .CanAmounts = flags("CanAmounts").Checked,
                                                        .CanExport = flags("CanExport").Checked,
                                                        .CanSend = flags("CanSend").Checked,
                                                        .CanArchive = flags("CanArchive").Checked,
                                                        .CanAssign = flags("CanAssign").Checked,
                                                        .Enabled = flags("Enabled").Checked
                                                    }
                                                    ' A new user is saved with no RowVersion. An
                                                    ' existing one passes its RowVersion so that
                                                    ' concurrent edits can be detected.
                                                    service.SaveUser(CLng(userEdit.EditValue), If(r Is Nothing, Nothing, DirectCast(r("RowVersion"), Byte())), access)
                                                    form.DialogResult = DialogResult.OK
                                                    form.Close()
                                                End Sub)
                                    End Sub
            form.ShowDialog(Me)
        End Using
        ' Runs after the dialog closes, whether it was saved or cancelled. Because AddRecord and
        ' EditCurrent also reload afterwards, the grid is loaded twice.
        LoadCurrentTab()
    End Sub

    Private Sub Tabs_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles Tabs.SelectedPageChanged
        ' Page-change events can fire inside InitializeComponent before the constructor assigns
        ' the service. This guard skips them until the form is fully built.
        If service Is Nothing Then Return
        UpdateForTab()
        SafeRun(AddressOf LoadCurrentTab)
    End Sub

    Private Sub ShowArchivedCheck_CheckedChanged(sender As Object, e As EventArgs) Handles ShowArchivedCheck.CheckedChanged
        SafeRun(AddressOf LoadCurrentTab)
    End Sub

    Private Sub Views_DoubleClick(sender As Object, e As EventArgs) Handles StagesView.DoubleClick, SourcesView.DoubleClick, ActivityTypesView.DoubleClick, LostReasonsView.DoubleClick, CategoriesView.DoubleClick, TagsView.DoubleClick, TemplatesView.DoubleClick, FieldsView.DoubleClick, UsersView.DoubleClick
        SafeRun(AddressOf EditCurrent)
    End Sub

    ''' <summary>
    ''' Only the stages, fields and users views have this handler, so the code translation applies
    ''' to those three grids. Null cells and codes not listed fall through and show their raw value.
    ''' </summary>
    Private Sub Views_CustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles StagesView.CustomColumnDisplayText, FieldsView.CustomColumnDisplayText, UsersView.CustomColumnDisplayText
        If e.Value Is Nothing OrElse IsDBNull(e.Value) Then Return
        Dim code = Convert.ToString(e.Value)
        ' القيم المخزنة أكواد إنجليزية ثابتة؛ تُعرض باللغة العربية فقط دون تغيير المخزّن
        Select Case e.Column.FieldName
            Case "RoleCode"
                e.DisplayText = If(code = "Employee", "موظف", If(code = "Leader", "قائد فريق", If(code = "Manager", "مدير", code)))
            Case "EntityKind"
                e.DisplayText = If(code = "Party", "العميل", If(code = "Deal", "الفرصة", If(code = "Case", "طلب الخدمة", code)))
            Case "FieldType"
                e.DisplayText = If(code = "Text", "نص", If(code = "Number", "رقم", If(code = "Date", "تاريخ", If(code = "Choice", "اختيار", If(code = "Boolean", "نعم أو لا", code)))))
            Case "ColorKey"
                e.DisplayText = If(code = "Primary", "أساسي", If(code = "Info", "سماوي", If(code = "Success", "أخضر", If(code = "Warning", "برتقالي", If(code = "Danger", "أحمر", If(code = "Neutral", "رمادي", code))))))
        End Select
    End Sub

    Private Sub BtnAdd_Click(sender As System.Object, e As System.EventArgs) Handles BtnAdd.Click
        SafeRun(AddressOf AddRecord)
    End Sub

    Private Sub BtnEdit_Click(sender As System.Object, e As System.EventArgs) Handles BtnEdit.Click
        SafeRun(AddressOf EditCurrent)
    End Sub

    Private Sub BtnArchive_Click(sender As System.Object, e As System.EventArgs) Handles BtnArchive.Click
        SafeRun(AddressOf ArchiveCurrent)
    End Sub

    ''' <summary>
    ''' The offset is the step in the active-stage list: −1 moves the stage toward the start, +1
    ''' toward the end.
    ''' </summary>
    Private Sub BtnUp_Click(sender As System.Object, e As System.EventArgs) Handles BtnUp.Click
        SafeRun(Sub() MoveStage(-1))
    End Sub

    Private Sub BtnDown_Click(sender As System.Object, e As System.EventArgs) Handles BtnDown.Click
        SafeRun(Sub() MoveStage(1))
    End Sub

    Private Sub BtnRefresh_Click(sender As System.Object, e As System.EventArgs) Handles BtnRefresh.Click
        SafeRun(AddressOf LoadCurrentTab)
    End Sub

    Private Sub BtnClose_Click(sender As System.Object, e As System.EventArgs) Handles BtnClose.Click
        Close()
    End Sub

    ''' <summary>
    ''' Returning True marks Escape and F5 as handled, so the focused grid or editor does not also
    ''' process them. All other keys keep their normal handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            Close()
            Return True
        ElseIf keyData = Keys.F5 Then
            SafeRun(AddressOf LoadCurrentTab)
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
