' Lists a company's projects in a grid and edits the focused one through side editors, with a
' second tab for the project's planned-cost items; the same form also serves as a modal picker
' that hands a chosen project, and optionally one of its items, back to the caller through the
' Returned* properties. Load decides the mode and shows or collapses the branch and items rows.
' Shown checks the schema and permission, then ReloadProjects fills the grid, and grid focus and
' click events feed LoadFocusedRow. Most handlers key on selectedId, where 0 means a new unsaved
' project. Item rows are saved one at a time when the item grid validates a row, after which
' UpdateItemsTotals pushes their planned-cost sum into the editors and into the project's grid
' row.
Imports DevExpress.XtraEditors

Public Class FrmProject

    ' مسار الاتصال بقاعدة الشركة النشطة؛ يُمرَّر من الاستدعاء
    Public Property ConnectionString As String = ""

#Region "التحكم بالإرجاع من المستندات"

    ' وضع الاختيار: تُفتح من الحسابات لاختيار مشروع، فتُرجَع بياناته
    Public Property PickerMode As Boolean

    ''' <summary>
    ''' Project ID handed back in picker mode; cleared on Load and on Esc, so 0 tells the caller
    ''' that nothing was picked.
    ''' </summary>
    Public Property ReturnedNo As Long

    ''' <summary>
    ''' Trimmed name of the returned project; empty whenever ReturnedNo is 0.
    ''' </summary>
    Public Property ReturnedName As String = ""

    ' في وضع الاختيار: يُفتح على بنود المشروع ليُختار بند بعينه
    Public Property PickerShowItems As Boolean

    ''' <summary>
    ''' When above zero in picker mode, Shown skips the project list and opens straight on this
    ''' project's items; it also makes Esc close instead of going back, and lets item read errors
    ''' reach the Shown handler, which reports them and closes.
    ''' </summary>
    Public Property PickerProjectID As Long

    ''' <summary>
    ''' Item returned with the project; ReturnFocusedProject and Esc leave it 0, while
    ''' ReturnFocusedItem takes it from the focused item row, including the inserted «بلا بند» row.
    ''' </summary>
    Public Property ReturnedItemNo As Long

    ''' <summary>
    ''' Trimmed item name; empty when ReturnedItemNo is not above zero.
    ''' </summary>
    Public Property ReturnedItemName As String = ""

#End Region

    ''' <summary>
    ''' Public constant passed as the document type when the project's archive is opened.
    ''' </summary>
    Public Const ArchiveDocumentType As Long = 66666666
    ''' <summary>
    ''' ID of the project loaded in the editors, 0 for a new unsaved one; save picks insert or
    ''' update on it, SaveStatus reports it as the record identity, and delete, print, archive,
    ''' variance and the items tab all need it above zero.
    ''' </summary>
    Private selectedId As Long
    ''' <summary>
    ''' Project requested through OpenArchiveRecord; Shown passes it to the first ReloadProjects and
    ''' then compares it with selectedId to tell whether that project was actually found and loaded.
    ''' </summary>
    Private pendingOpenId As Long
    ''' <summary>
    ''' Whether the branch row is currently expanded; ApplyBranchRowLayout compares against it so
    ''' the 34-unit height change happens once per state change, and save sends a Nothing BranchID
    ''' while it is False.
    ''' </summary>
    Private branchRowShown As Boolean

    ' مرجع مشروع بنوده معروضة في وضع الاختيار؛ تُحفظ لتبنى المخرجات عند اختيار البند
    Private pickerItemsProjectId As Long
    Private pickerItemsProjectName As String = ""

    ''' <summary>
    ''' Starts True, so a False result from ApplyItemsRow counts as a change and collapses the row
    ''' by 34; in picker mode ApplyItemsRow is never called and it stays True. Save passes it as
    ''' SaveBudgetAlertMode.
    ''' </summary>
    Private itemsRowShown As Boolean = True
    ''' <summary>
    ''' Project whose items are bound to ItemsGrid, 0 when none are. New item rows take it as
    ''' ProjectID, row validation refuses to save while it is 0, and RegisterPageChanged reloads
    ''' only when it differs from selectedId.
    ''' </summary>
    Private itemsProjectId As Long

    ''' <summary>
    ''' Picker client sizes at design DPI; ApplyPickerLayout scales them by the auto-scale ratio,
    ''' adds the window borders and caps them by the working area.
    ''' </summary>
    Friend Shared ReadOnly PickerClientSize As New System.Drawing.Size(720, 500)
    Friend Shared ReadOnly PickerMinimumClientSize As New System.Drawing.Size(560, 380)

    Public Sub New()
        InitializeComponent()
        ' The identity is evaluated on demand, so it always reflects the current selectedId as
        ' invariant text, or an empty string for a new project.
        SaveStatus.RecordIdentity = Function() If(selectedId > 0L, selectedId.ToString(Globalization.CultureInfo.InvariantCulture), "")
    End Sub

    ' تركيز سجل في الشاشة بعد الفتح من الأرشيف؛ يُحفظ المعرّف ليُفتح عند العرض إن لم تُحمّل القائمة بعد
    Friend Sub OpenArchiveRecord(recordId As Long)
        pendingOpenId = recordId
        ' Before Shown the grid has no data source, so only the stored ID is used later by
        ' ProjectFormShown; once the list is loaded the project is focused at once.
        If Grid.DataSource IsNot Nothing Then
            LocateProject(recordId)
        End If
    End Sub

    ''' <summary>
    ''' Every service call on this form resolves the connection afresh from the ConnectionString
    ''' property instead of caching the result.
    ''' </summary>
    Private Function Cs() As String
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString(ConnectionString)
    End Function

    ''' <summary>
    ''' The permission checks read legacy permission fields; this one guards opening the screen
    ''' outside picker mode and also inserting a new project.
    ''' </summary>
    Private Shared Function CanOpen() As Boolean
        Return SilaPermissionEvaluator.CanExecuteLegacyField("BarProject", False)
    End Function

    ''' <summary>
    ''' Needed to update an existing project, to edit and save items, and to offer the reset-alerts
    ''' menu entry.
    ''' </summary>
    Private Shared Function CanEdit() As Boolean
        Return SilaPermissionEvaluator.CanExecuteLegacyField("ChEditHaraka", False)
    End Function

    ''' <summary>
    ''' Needed to delete a project and to delete any item, including an item row that was never
    ''' saved.
    ''' </summary>
    Private Shared Function CanDelete() As Boolean
        Return SilaPermissionEvaluator.CanExecuteLegacyField("ChDeleteHaraka", False)
    End Function

    ' إظهار المشاريع المخفية في السجل لمن يملك الصلاحية
    Private Shared Function CanShowHidden() As Boolean
        Return SilaPermissionEvaluator.CanExecuteLegacyField("ShowHideProject", False)
    End Function

    ''' <summary>
    ''' A FixedToolWindow border set by the caller turns picker mode on, the same convention this
    ''' form uses when it opens FrmTreeCost and FrmBranch.
    ''' </summary>
    Private Sub ProjectFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        If FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow Then
            PickerMode = True
        End If

        ' The outputs are cleared on each load, so a form loaded again does not return an earlier
        ' pick.
        ReturnedNo = 0
        ReturnedName = ""
        ReturnedItemNo = 0
        ReturnedItemName = ""

        ' Picker mode hides the editors, command buttons and save status, leaving the grid alone,
        ' and makes the item grid read-only through ConfigurePickerItems.
        If PickerMode Then
            Text = "الحسابات | اختيار مشروع"
            HeaderLabel.Text = "اختيار مشروع"
            DescriptionLabel.Text = "انقر على المشروع مرتين أو اضغط Enter لاختياره."
            EditorsGroup.Visible = False
            CommandPanel.Visible = False
            SaveStatus.Visible = False
            StatusLabel.Text = "المشاريع الملغاة لا تظهر هنا. Esc للإغلاق دون اختيار."
            ConfigurePickerItems()
            ApplyPickerLayout()
        End If

        ' اختيار مركز التكلفة يتطلب ترخيص مراكز التكلفة
        If Not VelratoModuleAccessService.ScopeAvailable("CostCenters") Then
            TreeCostName.Enabled = False
            TreeCostName.ToolTip = "يتطلب ترخيص مراكز التكلفة."
        End If

        ' The branch and items rows are laid out only for editing; in picker mode the branch
        ' column is handled by ApplyPickerLayout instead.
        If Not PickerMode Then
            ApplyBranchRow()
            ApplyItemsRow()
        End If
    End Sub

#Region "حقل فرع المشروع"

    ' إظهار حقل الفرع إذا نشط الإعداد
    Private Sub ApplyBranchRow()
        ' Any failure reading the branch setting or checking the branch schema counts as "not
        ' shown" rather than stopping the form.
        Dim shown As Boolean
        Try
            shown = VelratoBranchSettings.IsEnabled() AndAlso VelratoBranchService.SchemaReady(Cs())
        Catch
            shown = False
        End Try
        ApplyBranchRowLayout(shown)
    End Sub

    ''' <summary>
    ''' Shows or hides the branch label, editor and grid column, then sets editors row 6 to 34 or 0
    ''' and adjusts the group height by the same amount. Example: going from hidden to shown sets
    ''' row 6 to 34 and adds 34 to EditorsGroup.Height; a second call with True returns early, so
    ''' the height is not added twice.
    ''' </summary>
    Private Sub ApplyBranchRowLayout(shown As Boolean)
        If shown = branchRowShown Then Return
        branchRowShown = shown
        BranchNameLabel.Visible = shown
        BranchName.Visible = shown
        View.Columns("BranchName").Visible = shown
        If shown Then View.Columns("BranchName").VisibleIndex = 9

        Dim delta As Integer = If(shown, 34, -34)
        Editors.RowStyles(6).Height = If(shown, 34.0!, 0.0!)
        EditorsGroup.Height += delta
    End Sub

#End Region

    ''' <summary>
    ''' Runs once the form is visible; schema and permission failures are thrown, so the shared
    ''' catch reports them and closes the form. Picker mode skips the open permission.
    ''' </summary>
    Private Sub ProjectFormShown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            If Not SilaProjectService.SchemaReady(Cs()) Then
                Throw New InvalidOperationException("يلزم تطبيق تحديث قاعدة الشركة لإتاحة المشاريع.")
            End If

            If Not PickerMode AndAlso Not CanOpen() Then
                Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية «المشاريع».")
            End If

            ' Fills the grid and focuses the project requested through OpenArchiveRecord, if any.
            ReloadProjects(pendingOpenId)

            ' For a caller-fixed project the name comes from the loaded list when that project is
            ' in it, otherwise from SilaDimensionUi; if the project has no items the user is told
            ' and the form closes with no result.
            If PickerMode AndAlso PickerProjectID > 0 Then
                ' اختيار بند بعينه: يُحمل بنود المشروع مباشرة
                Dim projectRow As Integer = View.LocateByValue("ProjectID", PickerProjectID)
                Dim pickedName As String = If(projectRow >= 0,
                    Convert.ToString(View.GetRowCellValue(projectRow, "ProjectName"), Globalization.CultureInfo.InvariantCulture).Trim(),
                    SilaDimensionUi.ProjectName(PickerProjectID))
                If Not ShowPickerItems(PickerProjectID, pickedName) Then
                    XtraMessageBox.Show(Me, "لا بنود لهذا المشروع. أضفها من بطاقة المشروع ← «بنود المشروع».", Text,
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Close()
                End If
            ElseIf PickerMode Then
                Grid.Focus()
            ElseIf pendingOpenId > 0 AndAlso selectedId = pendingOpenId Then
                StatusLabel.Text = "فُتح المشروع «" & ProjectName.Text.Trim() & "» من مركز الأرشيف."
            Else
                NewProject()
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmProject.ProjectFormShown",
                Me,
                ex.Message,
                MessageBoxIcon.Warning,
                "")
            Close()
        End Try
    End Sub

    ' إعادة تحميل سجل المشاريع ثم تركيز المشروع المطلوب
    Private Sub ReloadProjects(focusId As Long)
        ' Replaces the data source with a fresh read; the hidden-projects flag follows the user's
        ' permission, and the read also gets the picker flag and, in picker mode only, the current
        ' branch ID (0 otherwise).
        Grid.DataSource = SilaProjectService.ReadProjects(Cs(), CanShowHidden(), PickerMode, If(PickerMode, TelvaBexModule.CurrentBranchID, 0))
        ' With focusId 0 the focus is left wherever the new binding places it.
        If focusId > 0 Then LocateProject(focusId)
    End Sub

    Private Sub LocateProject(projectId As Long)
        Dim rowHandle As Integer = View.LocateByValue("ProjectID", CObj(projectId))
        ' Integer.MinValue is the handle LocateByValue returns when no row matches; focus and
        ' editors are then left as they are.
        If rowHandle = Integer.MinValue Then Return
        View.FocusedRowHandle = rowHandle
        View.MakeRowVisible(rowHandle)
        ' Called directly as well, so the editors are filled even when focus did not change.
        LoadFocusedRow()
    End Sub

    Private Sub FocusedProjectChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles View.FocusedRowChanged
        LoadFocusedRow()
    End Sub

    ''' <summary>
    ''' A click reloads too, so clicking the already focused row refills the editors from its grid
    ''' row.
    ''' </summary>
    Private Sub ProjectRowClick(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowClickEventArgs) Handles View.RowClick
        LoadFocusedRow()
    End Sub

    ''' <summary>
    ''' Copies the focused grid row into the editors inside SaveStatus.BeginLoading and then reports
    ''' a loaded state; picker mode never fills the editors. The optional columns BranchID,
    ''' BranchName, BudgetAlertMode, ItemCount and PlannedTotal are checked with Columns.Contains,
    ''' so a read without them still loads.
    ''' </summary>
    Private Sub LoadFocusedRow()
        If PickerMode Then Return
        Dim row As System.Data.DataRow = View.GetFocusedDataRow()
        If row Is Nothing Then Return

        Using SaveStatus.BeginLoading()
            selectedId = Convert.ToInt64(row("ProjectID"), Globalization.CultureInfo.InvariantCulture)
            ProjectNo.Text = Convert.ToString(row("ProjectNo"), Globalization.CultureInfo.InvariantCulture)
            ProjectName.Text = Convert.ToString(row("ProjectName"), Globalization.CultureInfo.InvariantCulture)
            ' Type and state are stored as combo indexes and assigned directly.
            ProjectType.SelectedIndex = Convert.ToInt32(row("ProjectType"), Globalization.CultureInfo.InvariantCulture)
            ProjectState.SelectedIndex = Convert.ToInt32(row("ProjectState"), Globalization.CultureInfo.InvariantCulture)
            CustomerTreeID.Text = IdText(row("CustomerTreeID"))
            CustomerName.Text = Convert.ToString(row("CustomerName"), Globalization.CultureInfo.InvariantCulture)
            DefaultTreeCostID.Text = IdText(row("DefaultTreeCostID"))
            TreeCostName.Text = Convert.ToString(row("TreeCostName"), Globalization.CultureInfo.InvariantCulture)
            ' DBNull becomes Nothing so the date and amount editors show empty.
            DateStart.EditValue = If(IsDBNull(row("DateStart")), Nothing, row("DateStart"))
            DateFinish.EditValue = If(IsDBNull(row("DateFinish")), Nothing, row("DateFinish"))
            ContractValue.EditValue = If(IsDBNull(row("ContractValue")), Nothing, row("ContractValue"))
            EstimatedCost.EditValue = If(IsDBNull(row("EstimatedCost")), Nothing, row("EstimatedCost"))
            ProjectDetails.Text = Convert.ToString(row("ProjectDetails"), Globalization.CultureInfo.InvariantCulture)
            HideProject.Checked = Convert.ToBoolean(row("HideProject"), Globalization.CultureInfo.InvariantCulture)
            ' The branch name is shown only when a positive branch ID exists, because IdText turns
            ' 0 and null into an empty string.
            BranchID.Text = If(row.Table.Columns.Contains("BranchID"), IdText(row("BranchID")), "")
            BranchName.Text = If(BranchID.Text = "" OrElse Not row.Table.Columns.Contains("BranchName"), "",
                Convert.ToString(row("BranchName"), Globalization.CultureInfo.InvariantCulture))
            BudgetAlertMode.SelectedIndex = AlertModeIndex(If(row.Table.Columns.Contains("BudgetAlertMode"),
                                                              row("BudgetAlertMode"), Nothing))
            ' Items drive the totals: with ItemCount 3 and PlannedTotal 1500 the total shows 1500
            ' and EstimatedCost becomes read-only; with ItemCount 0 the total is cleared even if a
            ' stored value exists.
            Dim itemCount As Integer = If(row.Table.Columns.Contains("ItemCount") AndAlso Not IsDBNull(row("ItemCount")),
                                          Convert.ToInt32(row("ItemCount"), Globalization.CultureInfo.InvariantCulture), 0)
            PlannedTotal.EditValue = If(itemCount > 0 AndAlso row.Table.Columns.Contains("PlannedTotal") AndAlso
                                        Not IsDBNull(row("PlannedTotal")), row("PlannedTotal"), Nothing)
            ApplyEstimatedCostLock(itemCount > 0)

            StatusLabel.Text = "تعديل المشروع «" & ProjectName.Text.Trim() & "». غيّر البيانات ثم التخزين (F10)."
            ' Reloads the items tab for this project if it is on screen, otherwise unbinds it.
            RefreshItemsPage()
        End Using
        SaveStatus.ReportLoaded()
    End Sub

    ' عرض المعرّف الرقمي للمستخدم؛ لا يظهر شيء إن خلا من القيمة
    Private Shared Function IdText(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Dim number As Long = Convert.ToInt64(value, Globalization.CultureInfo.InvariantCulture)
        ' Zero and negative IDs display as empty: 0 gives "", 42 gives "42".
        Return If(number > 0, number.ToString(Globalization.CultureInfo.InvariantCulture), "")
    End Function

    ' قراءة المعرّف الرقمي من حقل مخفي؛ صفر إن فارغًا أو تالفًا
    Private Shared Function IdValue(editor As DevExpress.XtraEditors.TextEdit) As Long
        Dim number As Long
        ' Text is trimmed, and anything that is not a positive integer, such as "abc", "-5" or "",
        ' gives 0.
        If Long.TryParse(If(editor.Text, "").Trim(), Globalization.NumberStyles.Integer,
                         Globalization.CultureInfo.InvariantCulture, number) AndAlso number > 0 Then Return number
        Return 0
    End Function

    ''' <summary>
    ''' The time part is dropped so only the calendar date is saved; an empty editor gives Nothing.
    ''' </summary>
    Private Shared Function DateValue(editor As DevExpress.XtraEditors.DateEdit) As Date?
        If editor.EditValue Is Nothing OrElse IsDBNull(editor.EditValue) Then Return Nothing
        Return Convert.ToDateTime(editor.EditValue, Globalization.CultureInfo.InvariantCulture).Date
    End Function

    ''' <summary>
    ''' An empty or whitespace-only value gives Nothing rather than 0, so "not entered" stays
    ''' distinct from a zero amount.
    ''' </summary>
    Private Shared Function AmountValue(editor As DevExpress.XtraEditors.TextEdit) As Decimal?
        If editor.EditValue Is Nothing OrElse IsDBNull(editor.EditValue) OrElse
           Convert.ToString(editor.EditValue, Globalization.CultureInfo.InvariantCulture).Trim() = "" Then Return Nothing
        Return Convert.ToDecimal(editor.EditValue, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Resets every editor to a blank project inside BeginLoading, as LoadFocusedRow does, then
    ''' reports the new state; state defaults to index 1, while type and alert mode default to index
    ''' 0.
    ''' </summary>
    Private Sub NewProject()
        Using SaveStatus.BeginLoading()
            selectedId = 0
            ProjectNo.Text = ""
            ProjectName.Text = ""
            ProjectType.SelectedIndex = 0
            ProjectState.SelectedIndex = 1
            CustomerTreeID.Text = ""
            CustomerName.Text = ""
            DefaultTreeCostID.Text = ""
            TreeCostName.Text = ""
            DateStart.EditValue = Nothing
            DateFinish.EditValue = Nothing
            ContractValue.EditValue = Nothing
            EstimatedCost.EditValue = Nothing
            ProjectDetails.Text = ""
            HideProject.Checked = False
            BranchID.Text = ""
            BranchName.Text = ""
            BudgetAlertMode.SelectedIndex = 0
            PlannedTotal.EditValue = Nothing
            ApplyEstimatedCostLock(False)
            ' Leaving the items tab this way passes through RegisterPageChanging, which commits
            ' any pending item edit first.
            RegisterTabs.SelectedTabPage = RegisterProjectsPage
            ' With selectedId now 0 this disables the items tab and unbinds its grid.
            RefreshItemsPage()
            StatusLabel.Text = "أدخل اسم المشروع وبياناته ثم التخزين (F10). الكود يُولَّد تلقائيًا إن تُرك فارغًا."
            ProjectName.Focus()
        End Using
        SaveStatus.ReportNew()
    End Sub

    Private Sub NewProjectClick(sender As Object, e As EventArgs) Handles BtnNew.Click
        NewProject()
    End Sub

    Private Sub SaveProjectClick(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try
            ' A pending item row that fails validation stops the save silently, since
            ' ItemsInvalidRow has already shown its error.
            If Not CommitItemEdits() Then Return
            ' Updating needs edit rights; inserting needs only the screen's open right.
            If selectedId > 0 AndAlso Not CanEdit() Then
                Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية تعديل الحركات.")
            End If
            If selectedId = 0 AndAlso Not CanOpen() Then
                Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية «المشاريع».")
            End If

            ' Unselected combos fall back to type 0 and state 1, and empty customer or cost-center
            ' links become 0 through IdValue.
            Dim record As New SilaProjectRecord With {
                .ProjectID = selectedId,
                .ProjectNo = ProjectNo.Text,
                .ProjectName = ProjectName.Text,
                .ProjectType = Math.Max(0, ProjectType.SelectedIndex)}
            record.ProjectState = If(ProjectState.SelectedIndex < 0, 1, ProjectState.SelectedIndex)
            record.CustomerTreeID = IdValue(CustomerTreeID)
            record.DefaultTreeCostID = IdValue(DefaultTreeCostID)
            record.DateStart = DateValue(DateStart)
            record.DateFinish = DateValue(DateFinish)
            record.ContractValue = AmountValue(ContractValue)
            record.EstimatedCost = AmountValue(EstimatedCost)
            record.ProjectDetails = ProjectDetails.Text
            record.HideProject = HideProject.Checked
            ' With the branch row hidden BranchID is Nothing; with it shown, a cleared branch
            ' gives 0.
            record.BranchID = If(Not branchRowShown, CType(Nothing, Long?), IdValue(BranchID))
            ' Maps the combo index back to the stored mode, with index 0 giving Nothing.
            record.BudgetAlertMode = AlertModeValue(BudgetAlertMode.SelectedIndex)
            record.SaveBudgetAlertMode = itemsRowShown

            ' Captured before the save because selectedId is replaced by the saved ID just after
            ' it.
            Dim forInsert As Boolean = (selectedId = 0)
            Dim operation = SaveStatus.BeginOperation()
            ' The result carries the final ID and number, the number being generated when the code
            ' was left empty; both are written back so the next save updates this project instead
            ' of inserting another.
            Dim saved As SilaProjectSaveResult = SilaProjectService.SaveProject(Cs(), record, MedicalClinicalSql.UserNo())
            selectedId = saved.ProjectID
            ProjectNo.Text = saved.ProjectNo
            SaveStatus.ReportSaved(operation, "تم الحفظ")

            Dim projectNameTrim As String = record.ProjectName.Trim()
            TelvaBexModule.SetUserHistory(0L, saved.ProjectID, If(forInsert, "إضافة مشروع", "تعديل مشروع"),
                (If(forInsert, "إضافة المشروع [ ", "تعديل بيانات المشروع [ ")) & saved.ProjectID & " - " & projectNameTrim & " ]  عند الساعة: " & Now & " ")

            ' Reloading refocuses the saved project, which refills the editors and the items tab
            ' from the stored row.
            ReloadProjects(saved.ProjectID)
            Dim message As String = "حُفظ المشروع «" & projectNameTrim & "» بالكود " & saved.ProjectNo & "."
            ' EnabledProjects means this save also switched the company's projects setting on, so
            ' the session cache of read-only data is cleared; LicenceBlockedEnable means that
            ' switch was refused for lack of the projects licence.
            If saved.EnabledProjects Then
                VelratoReadOnlyDataLoader.ClearSessionCache()
                message &= " فُعِّل إعداد المشاريع للشركة."
                TelvaBexModule.SetUserHistory(0L, saved.ProjectID, "تفعيل المشاريع",
                    "تفعيل إعداد المشاريع للشركة مع حفظ أول مشروع عند الساعة: " & Now & " ")
            End If
            If saved.LicenceBlockedEnable Then
                message &= " لم يُفعَّل إعداد المشاريع للشركة لأنه يحتاج ترخيص المشاريع."
            End If
            ' The hint appears only for a new project when the items feature is available.
            If forInsert AndAlso itemsRowShown Then
                message &= " أضف بنوده وتكلفتها المخططة من تبويب «بنود المشروع»."
            End If
            StatusLabel.Text = message
        Catch ex As Exception
            ' The status line gets a user-facing message and the error dialog gets the full
            ' exception.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message,
                "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmProject.SaveProjectClick",
                Me,
                ex.Message,
                MessageBoxIcon.Warning,
                "")
        End Try
    End Sub

    ''' <summary>
    ''' Needs a loaded project and delete rights, then a Yes confirmation; the ID and name are
    ''' captured first because NewProject clears both.
    ''' </summary>
    Private Sub DeleteProjectClick(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If selectedId = 0 Then
            StatusLabel.Text = "اختر مشروعًا من القائمة أولًا."
            Return
        End If
        Try
            If Not CanDelete() Then
                Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية حذف الحركات.")
            End If

            Dim projectNameTrim As String = ProjectName.Text.Trim()
            If XtraMessageBox.Show(Me, "هل تريد حذف المشروع «" & projectNameTrim & "»؟", Text,
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> Windows.Forms.DialogResult.Yes Then Return

            Dim deletedId As Long = selectedId
            SilaProjectService.DeleteProject(Cs(), deletedId, MedicalClinicalSql.UserNo())
            TelvaBexModule.SetUserHistory(0L, deletedId, "حذف مشروع",
                "حذف المشروع [ " & deletedId & " - " & projectNameTrim & " ]  عند الساعة: " & Now & " ")
            ' Reloading with 0 focuses no particular project, and NewProject then clears the
            ' editors so the deleted project does not stay on screen.
            ReloadProjects(0)
            NewProject()
            StatusLabel.Text = "حُذف المشروع «" & projectNameTrim & "»."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message,
                "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmProject.DeleteProjectClick",
                Me,
                ex.Message,
                MessageBoxIcon.Warning,
                "")
        End Try
    End Sub

    ''' <summary>
    ''' F5 handler: reloads the list and refocuses the current project; unlike the button actions,
    ''' failures here go to the status line only.
    ''' </summary>
    Private Sub RefreshProjects()
        Try
            Dim selectedAt As Long = selectedId
            ReloadProjects(selectedAt)
            StatusLabel.Text = "حُدِّثت قائمة المشاريع."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmProject.RefreshProjects", ex.Message)
        End Try
    End Sub

    ' طباعة: كشف المشروع المحدد لمن يملك صلاحيته، وإلا سجل المشاريع كما هو ظاهر
    Private Sub PrintProjectsClick(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' With a loaded project and the statement permission this previews that project's
        ' statement and returns; otherwise the grid itself is printed with its current filter.
        If selectedId > 0 AndAlso SilaPermissionEvaluator.CanExecuteLegacyField("BarProjectHaraka", False) Then
            Try
                SilaProjectStatementPrinter.ShowPreview(Me, Cs(), selectedId, Nothing, Nothing)
                TelvaBexModule.SetUserHistory(0L, 0L, "طباعة كشف مشروع",
                    "كشف المشروع [ " & ProjectName.Text.Trim() & " ] عند الساعة: " & Now & " ")
                StatusLabel.Text = "طُبع كشف المشروع «" & ProjectName.Text.Trim() & "». لطباعة السجل كله اختر «جديد» ثم طباعة."
            Catch ex As Exception
                StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message,
                    "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
                FrmVelratoErrorDetails.ShowFailureWithSeverity(
                    "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                    ex,
                    "FrmProject.PrintProjectsClick",
                    Me,
                    ex.Message,
                    MessageBoxIcon.Warning,
                    "")
            End Try
            Return
        End If

        Try
            ' The preview is shown modally inside the Using blocks, so the printing system and the
            ' link it displays are disposed only after the dialog closes.
            Using printingSystem As New DevExpress.XtraPrinting.PrintingSystem()
            Using printableComponentLink1 As New DevExpress.XtraPrinting.PrintableComponentLink(printingSystem)
            printingSystem.Links.Add(printableComponentLink1)
            printableComponentLink1.Component = Grid
            ' The link is prepared for right-to-left output before the report frame and document
            ' are built.
            SilaGridPrint.PrepareRightToLeft(printableComponentLink1)
            printableComponentLink1.RightToLeftLayout = True
            VelratoReportFrame.Apply(printableComponentLink1, BuildPrintFrame())
            printingSystem.ExportOptions.PrintPreview.DefaultFileName = "المشاريع"
            printableComponentLink1.CreateDocument()

            Using reportForm As New FrmReport()
                reportForm.docViewer.DocumentSource = printableComponentLink1
                reportForm.docViewer.Refresh()
                reportForm.DocumentTitel = "المشاريع"
                reportForm.ShowDialog(Me)
            End Using
            End Using
            End Using
            TelvaBexModule.SetUserHistory(0L, 0L, "طباعة المشاريع",
                "طباعة سجل المشاريع عند الساعة: " & Now & " ")
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message,
                "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmProject.PrintProjectsClick",
                Me,
                ex.Message,
                MessageBoxIcon.Warning,
                "")
        End Try
    End Sub

    ' إطار طباعة سجل المشاريع مع ذكر المرشح الفعّال
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        ' The header names the printing user and the print time, and AddGridFilter adds the grid's
        ' active filter.
        Dim frame As New VelratoReportFrameInfo With {
            .Title = "المشاريع",
            .PrintedBy = Convert.ToString(TelvaBexModule.UserCaption),
            .PrintedAt = Now}
        frame.AddGridFilter(Grid)
        Return frame
    End Function

    ' فتح الأرشيف الإلكتروني للمشروع الحالي: الملفات محفوظة عليه
    ' وتظهر أيضًا في الأرشيف المركزي تحت فئة «المشاريع»
    Private Sub ArchiveProjectClick(sender As Object, e As EventArgs) Handles BtnArsheef.Click
        ' A new project has no ID to attach files to, so it must be saved before its archive can
        ' open.
        If selectedId = 0 Then
            StatusLabel.Text = "اختر مشروعًا من السجل أو احفظ المشروع الجديد أولًا، ثم افتح أرشيفه."
            Return
        End If

        Dim projectNameTrim As String = ProjectName.Text.Trim()
        ' The archive is keyed by ArchiveDocumentType and the project ID, with the project name in
        ' the window caption.
        SilaArchiveLauncher.Open(Me, ArchiveDocumentType, selectedId, "بيانات مشروع", "", False,
            "إضـافـة مـسـتند | " & projectNameTrim)
        StatusLabel.Text = "أرشيف المشروع «" & projectNameTrim & "»: الملفات محفوظة على المشروع وتظهر أيضًا في مركز الأرشيف تحت «المشاريع»."
    End Sub

    ' في وضع الاختيار: إعادة الصف الحالي لتعبأ به الشاشة الآمرة
    Private Sub ReturnFocusedProject()
        Dim row As System.Data.DataRow = View.GetFocusedDataRow()
        If row Is Nothing Then Return

        Dim projectIdVal As Long = Convert.ToInt64(row("ProjectID"), Globalization.CultureInfo.InvariantCulture)
        Dim projectNameVal As String = Convert.ToString(row("ProjectName"), Globalization.CultureInfo.InvariantCulture).Trim()
        ' When items were requested and the project has items, the form switches to them instead
        ' of closing; otherwise the project alone is returned with the item outputs cleared.
        If PickerShowItems AndAlso ShowPickerItems(projectIdVal, projectNameVal) Then Return

        ReturnedNo = projectIdVal
        ReturnedName = projectNameVal
        ReturnedItemNo = 0
        ReturnedItemName = ""
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    ' في وضع الاختيار: تهيئة شكل النافذة المنبثقة لتظهر فوق النافذة الآمرة
    Private Sub ApplyPickerLayout()
        ' Columns not found by name are skipped rather than failing.
        For Each cn As String In New String() {"colProjectTypeName", "colDateStart", "colDateFinish",
            "colContractValue", "colTreeCostName", "colHideProject"}
            Dim col As DevExpress.XtraGrid.Columns.GridColumn = View.Columns.ColumnByName(cn)
            If col Is Nothing Then Continue For
            col.Visible = False
        Next

        Dim branchOn As Boolean
        Try
            branchOn = VelratoBranchSettings.IsEnabled() AndAlso VelratoBranchService.SchemaReady(Cs())
        Catch
            branchOn = False
        End Try
        ' The branch column follows the same setting and schema check as ApplyBranchRow, with any
        ' failure hiding it.
        View.Columns("BranchName").Visible = branchOn
        View.OptionsView.ColumnAutoWidth = True

        ' Sizes scale by the auto-scale ratio, gain the window borders and are capped by the
        ' working area; at 150% with borders of 16 by 39, 720 by 500 becomes 1096 by 789.
        Dim scaleFactor As Single = If(AutoScaleDimensions.Width > 0F, CurrentAutoScaleDimensions.Width / AutoScaleDimensions.Width, 1.0F)
        Dim borders = Size - ClientSize
        ' The owner, or else the active form, is the centering anchor; it is dropped when it is
        ' this form, disposed or minimized, and then the screen under the cursor is used.
        Dim ownerForm As Form = If(Me.Owner, Form.ActiveForm)
        If ownerForm Is Me OrElse (ownerForm IsNot Nothing AndAlso (ownerForm.IsDisposed OrElse ownerForm.WindowState = FormWindowState.Minimized)) Then ownerForm = Nothing
        Dim workingArea As System.Drawing.Rectangle = If(ownerForm Is Nothing, Screen.FromPoint(Windows.Forms.Cursor.Position).WorkingArea, Screen.FromControl(ownerForm).WorkingArea)
        MinimumSize = New Size(Math.Min(CInt(PickerMinimumClientSize.Width * scaleFactor) + borders.Width, workingArea.Width),
                               Math.Min(CInt(PickerMinimumClientSize.Height * scaleFactor) + borders.Height, workingArea.Height))
        Size = New Size(Math.Min(CInt(PickerClientSize.Width * scaleFactor) + borders.Width, workingArea.Width),
                        Math.Min(CInt(PickerClientSize.Height * scaleFactor) + borders.Height, workingArea.Height))

        Dim center As System.Drawing.Point = If(ownerForm Is Nothing,
            New System.Drawing.Point(workingArea.Left + workingArea.Width \ 2, workingArea.Top + workingArea.Height \ 2),
            New System.Drawing.Point(ownerForm.Left + ownerForm.Width \ 2, ownerForm.Top + ownerForm.Height \ 2))
        StartPosition = FormStartPosition.Manual
        ' Centers on the anchor and then clamps into the working area, so a centered left edge of
        ' -50 is moved up to workingArea.Left.
        Location = New System.Drawing.Point(Math.Max(workingArea.Left, Math.Min(workingArea.Right - Width, center.X - Width \ 2)),
                                           Math.Max(workingArea.Top, Math.Min(workingArea.Bottom - Height, center.Y - Height \ 2)))
    End Sub

#Region "وضع اختيار بنود المشروع"

    ' تهيئة تبويب البنود للعرض فقط لغرض اختيار البند
    Private Sub ConfigurePickerItems()
        ' With the tab headers hidden, the picker moves between the project list and the items
        ' only by picking and by Esc.
        RegisterTabs.ShowTabHeader = DevExpress.Utils.DefaultBoolean.False
        ItemsView.OptionsBehavior.Editable = False
        ItemsView.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None
        ItemsView.OptionsView.ShowFooter = False
        ItemsView.OptionsSelection.EnableAppearanceFocusedCell = False
        ItemsView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        ItemsView.Columns("Note").Visible = False
        ItemsView.Columns("HideItem").Visible = False
    End Sub

    ' فتح بنود المشروع مباشرة إن وُجدت؛ يُعاد false إن خلا المشروع من البنود أو تعذرت قراءتها عند الاختيار من القائمة
    Private Function ShowPickerItems(projectId As Long, projectTitle As String) As Boolean
        Dim items As System.Data.DataTable
        Try
            items = SilaProjectItemService.ReadItems(Cs(), projectId, False)
        Catch ex As Exception When PickerProjectID = 0
            Return False
        End Try
        ' An empty item table also gives False: from the list the project is returned alone, while
        ' for a fixed project Shown reports that there are no items and closes.
        If items.Rows.Count = 0 Then Return False
        LoadPickerItems(projectId, projectTitle, items)
        Return True
    End Function

    Private Sub LoadPickerItems(projectId As Long, projectTitle As String, table As System.Data.DataTable)
        ' Adds a «بلا بند» row with ID 0 at the top and accepts it so it reads as unchanged, then
        ' binds the table and remembers the project for ReturnFocusedItem.
        Dim noneRow As System.Data.DataRow = table.NewRow()
        noneRow("ProjectItemID") = 0L
        noneRow("ItemNo") = ""
        noneRow("ItemName") = "بلا بند"
        table.Rows.InsertAt(noneRow, 0)
        table.AcceptChanges()
        pickerItemsProjectId = projectId
        pickerItemsProjectName = projectTitle
        ItemsGrid.DataSource = table
        RegisterItemsPage.PageEnabled = True
        RegisterTabs.SelectedTabPage = RegisterItemsPage
        HeaderLabel.Text = "اختيار بند المشروع — " & projectTitle
        DescriptionLabel.Text = "انقر على البند مرتين أو اضغط Enter لاختياره؛ «بلا بند» يختار المشروع وحده."
        StatusLabel.Text = If(PickerProjectID > 0, "Esc للإغلاق دون اختيار.", "Esc للعودة إلى قائمة المشاريع.")
        ' Row 0 is the «بلا بند» row, so pressing Enter at once picks it.
        ItemsView.FocusedRowHandle = 0
        ItemsGrid.Focus()
    End Sub

    ' العودة من بنود المشروع إلى قائمة المشاريع (اختيار مشروع آخر)
    Private Sub BackToPickerProjects()
        ' Clearing the remembered project makes the next Esc close the picker and makes
        ' ReturnFocusedItem do nothing.
        pickerItemsProjectId = 0
        pickerItemsProjectName = ""
        RegisterTabs.SelectedTabPage = RegisterProjectsPage
        HeaderLabel.Text = "اختيار مشروع"
        DescriptionLabel.Text = "انقر على المشروع مرتين أو اضغط Enter لاختياره."
        StatusLabel.Text = "المشاريع الملغاة لا تظهر هنا. Esc للإغلاق دون اختيار."
        Grid.Focus()
    End Sub

    ' في وضع اختيار البند: إعادة المشروع والبند المفتوحين ثم الإغلاق
    Private Sub ReturnFocusedItem()
        Dim row As System.Data.DataRow = ItemsView.GetFocusedDataRow()
        ' Acts only while an item list loaded by LoadPickerItems is active.
        If row Is Nothing OrElse pickerItemsProjectId = 0 Then Return

        ReturnedNo = pickerItemsProjectId
        ReturnedName = pickerItemsProjectName
        ReturnedItemNo = SilaDimensionTags.ToId(row("ProjectItemID"))
        ' The name is returned only for a positive item ID, so the «بلا بند» row gives an empty
        ' name.
        ReturnedItemName = If(ReturnedItemNo > 0,
            Convert.ToString(row("ItemName"), Globalization.CultureInfo.InvariantCulture).Trim(), "")
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Only a double-click on a row picks; headers and empty space fail the hit test.
    ''' </summary>
    Private Sub GridDoubleClick(sender As Object, e As EventArgs) Handles View.DoubleClick
        If Not PickerMode Then Return
        ' The handler needs a location, so it casts the arguments to DXMouseEventArgs and stops
        ' when the cast fails.
        Dim me_ As DevExpress.Utils.DXMouseEventArgs = TryCast(CObj(e), DevExpress.Utils.DXMouseEventArgs)
        If me_ Is Nothing Then Return
        Dim hit As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = View.CalcHitInfo(me_.Location)
        If hit.InRow OrElse hit.InRowCell Then
            ReturnFocusedProject()
        End If
    End Sub

    Private Sub GridKeyDown(sender As Object, e As KeyEventArgs) Handles View.KeyDown
        ' Enter picks the focused project; RowCount above zero keeps it from acting on an empty
        ' list, and Handled stops the grid's own Enter handling.
        If PickerMode AndAlso e.KeyCode = Keys.Enter AndAlso View.RowCount > 0 Then
            e.Handled = True
            ReturnFocusedProject()
        End If
    End Sub

    Private Sub ProjectFormKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Outside picker mode Esc is ignored while an item row is being edited or has unsaved
            ' changes, leaving it to the item grid (the invalid-row message tells users to press
            ' Esc to undo). Otherwise it goes back to the list from list-opened items, or closes
            ' with the outputs cleared.
            If Not (Not PickerMode AndAlso RegisterTabs.SelectedTabPage Is RegisterItemsPage AndAlso
                    (ItemsView.IsEditing OrElse ItemsView.FocusedRowModified)) Then
                ' في اختيار البنود بعد اختيار مشروع من القائمة: Esc يعود إلى المشاريع؛ وإلا يغلق دون اختيار
                If PickerMode AndAlso pickerItemsProjectId > 0 AndAlso PickerProjectID = 0 Then
                    e.Handled = True
                    BackToPickerProjects()
                Else
                    ReturnedNo = 0
                    ReturnedName = ""
                    ReturnedItemNo = 0
                    ReturnedItemName = ""
                    Close()
                End If
            End If
        ElseIf Not PickerMode Then
            ' Shortcuts work only outside picker mode and go through PerformClick so the same
            ' handlers and permission checks run; F6 does nothing while the variance button is
            ' hidden.
            Select Case e.KeyCode
                Case Keys.F10
                    e.Handled = True
                    BtnSave.PerformClick()
                Case Keys.F11
                    e.Handled = True
                    BtnDelete.PerformClick()
                Case Keys.F1
                    e.Handled = True
                    BtnNew.PerformClick()
                Case Keys.F12
                    e.Handled = True
                    BtnPrint.PerformClick()
                Case Keys.F5
                    e.Handled = True
                    RefreshProjects()
                Case Keys.F6
                    e.Handled = True
                    If BtnVariance.Visible Then BtnVariance.PerformClick()
            End Select
        End If
    End Sub

#End Region

#Region "تبويب بنود المشروع"

    ' إظهار تبويب البنود وزر الانحرافات إن فُعّلا
    Private Sub ApplyItemsRow()
        Dim shown As Boolean
        Try
            ' A failed schema check hides the items tab and fields rather than stopping the form.
            shown = SilaProjectItemService.SchemaReady(Cs())
        Catch
            shown = False
        End Try
        ApplyItemsLayout(shown)
    End Sub

    ''' <summary>
    ''' Page visibility and the variance button are set on every call, and the button also needs its
    ''' own permission; the editors row 7 and group height change only when the state flips, as in
    ''' ApplyBranchRowLayout.
    ''' </summary>
    Private Sub ApplyItemsLayout(shown As Boolean)
        RegisterItemsPage.PageVisible = shown
        BtnVariance.Visible = shown AndAlso SilaPermissionEvaluator.CanExecuteLegacyField("BarProjectVariance", False)
        If shown = itemsRowShown Then Return
        itemsRowShown = shown
        BudgetAlertModeLabel.Visible = shown
        BudgetAlertMode.Visible = shown
        PlannedTotalLabel.Visible = shown
        PlannedTotal.Visible = shown
        Editors.RowStyles(7).Height = If(shown, 34.0!, 0.0!)
        EditorsGroup.Height += If(shown, 34, -34)
    End Sub

    ''' <summary>
    ''' Combo index 0 means "none": stored 0, 1 and 2 become 1, 2 and 3, while null or any value
    ''' outside 0..2 becomes 0.
    ''' </summary>
    Private Shared Function AlertModeIndex(value As Object) As Integer
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Dim mode As Integer = Convert.ToInt32(value, Globalization.CultureInfo.InvariantCulture)
        Return If(mode < 0 OrElse mode > 2, 0, mode + 1)
    End Function

    ''' <summary>
    ''' Inverse of AlertModeIndex: index 0, or -1 for no selection, gives Nothing, and index 3 gives
    ''' 2.
    ''' </summary>
    Private Shared Function AlertModeValue(index As Integer) As Integer?
        If index <= 0 Then Return Nothing
        Return index - 1
    End Function

    ' عند وجود بنود تصير التكلفة التقديرية مجموعها؛ لذلك يُقفل تحريرها
    Private Sub ApplyEstimatedCostLock(locked As Boolean)
        ' Only the read-only flag and tooltip change here; the value itself is set by
        ' LoadFocusedRow or UpdateItemsTotals.
        EstimatedCost.Properties.ReadOnly = locked
        EstimatedCost.ToolTip = If(locked,
            "مجموع التكلفة المخططة لبنود المشروع؛ يُعدَّل من تبويب «بنود المشروع»",
            "الموازنة التقديرية التي تُقارن بالتكلفة الفعلية في كشف المشروع")
    End Sub

    ' متاح بعد حفظ المشروع؛ لا تُحمّل بنوده إلا حين يُفتح تبويب البنود
    Private Sub RefreshItemsPage()
        If PickerMode Then Return
        ' The tab is enabled only for a saved project when the items feature is available.
        RegisterItemsPage.PageEnabled = itemsRowShown AndAlso selectedId > 0
        ' Loads at once if the items tab is on screen; otherwise the grid is unbound and
        ' itemsProjectId set to 0, which makes RegisterPageChanged load it when the tab is opened.
        If RegisterTabs.SelectedTabPage Is RegisterItemsPage AndAlso RegisterItemsPage.PageEnabled Then
            LoadItems()
        Else
            itemsProjectId = 0
            ItemsGrid.DataSource = Nothing
        End If
    End Sub

    ' لا يُسمح بمغادرة تبويب البنود إلا بعد حفظ صفها الحالي
    Private Sub RegisterPageChanging(sender As Object, e As DevExpress.XtraTab.TabPageChangingEventArgs) Handles RegisterTabs.SelectedPageChanging
        If PickerMode Then Return
        ' Cancelling keeps the user on the items tab while the current item row fails validation.
        If e.PrevPage Is RegisterItemsPage AndAlso Not CommitItemEdits() Then e.Cancel = True
    End Sub

    Private Sub RegisterPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles RegisterTabs.SelectedPageChanged
        If PickerMode OrElse e.Page IsNot RegisterItemsPage Then Return
        ' Reloads only when the bound items belong to another project, so switching tabs back and
        ' forth keeps the grid as it is.
        If itemsProjectId <> selectedId Then LoadItems()
        ItemsGrid.Focus()
    End Sub

    ' يُنهي التحرير قبل الحفظ أو الخروج من التبويب؛ false إن رُفض صفّ
    Private Function CommitItemEdits() As Boolean
        ' There is nothing to commit in picker mode or when no items are bound.
        If PickerMode OrElse ItemsGrid.DataSource Is Nothing Then Return True
        ' CloseEditor pushes the active cell value into the row before UpdateCurrentRow validates
        ' it, which runs ItemsValidateRow and its save.
        ItemsView.CloseEditor()
        Return ItemsView.UpdateCurrentRow()
    End Function

    Private Sub LoadItems()
        ' Without a saved project or the items feature the grid is unbound, so no row can be saved
        ' against it.
        If selectedId = 0 OrElse Not itemsRowShown Then
            itemsProjectId = 0
            ItemsGrid.DataSource = Nothing
            Return
        End If
        Try
            ' With CanEdit the grid is editable with a new-item row at the bottom; without it the
            ' items are read-only. A failed read unbinds the grid and resets itemsProjectId.
            ItemsGrid.DataSource = SilaProjectItemService.ReadItems(Cs(), selectedId, True)
            itemsProjectId = selectedId
            Dim editable As Boolean = CanEdit()
            ItemsView.OptionsBehavior.Editable = editable
            ItemsView.OptionsView.NewItemRowPosition = If(editable, DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom,
                                                                   DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None)
            StatusLabel.Text = If(editable,
                "بنود «" & ProjectName.Text.Trim() & "»: اكتب البند ومخططه في الصف الأخير، ويُحفظ عند مغادرة صفه. Delete لحذف بند بلا مستندات.",
                "بنود «" & ProjectName.Text.Trim() & "» للعرض فقط؛ تعديلها يحتاج صلاحية تعديل الحركات.")
        Catch ex As Exception
            itemsProjectId = 0
            ItemsGrid.DataSource = Nothing
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmProject.LoadItems", ex.Message)
        End Try
    End Sub

    Private Sub ItemsInitNewRow(sender As Object, e As DevExpress.XtraGrid.Views.Grid.InitNewRowEventArgs) Handles ItemsView.InitNewRow
        ' A new row starts with ID 0, marking it unsaved, the bound project as ProjectID, zero
        ' cost and order, and the item visible.
        ItemsView.SetRowCellValue(e.RowHandle, "ProjectItemID", 0L)
        ItemsView.SetRowCellValue(e.RowHandle, "ProjectID", itemsProjectId)
        ItemsView.SetRowCellValue(e.RowHandle, "PlannedCost", 0D)
        ItemsView.SetRowCellValue(e.RowHandle, "SortOrder", 0)
        ItemsView.SetRowCellValue(e.RowHandle, "HideItem", False)
    End Sub

    ' حفظ بند حين مغادرة صفه، الكود وترتيب العرض يُولَّدان داخل المخزن
    Private Sub ItemsValidateRow(sender As Object, e As DevExpress.XtraGrid.Views.Base.ValidateRowEventArgs) Handles ItemsView.ValidateRow
        If PickerMode Then Return
        Dim row As System.Data.DataRowView = TryCast(e.Row, System.Data.DataRowView)
        If row Is Nothing Then Return
        Try
            ' Errors in this block become row validation errors instead of dialogs;
            ' ItemsInvalidRow then shows them.
            If itemsProjectId = 0 Then Throw New InvalidOperationException("احفظ المشروع أولًا ثم أضف بنوده.")
            If Not CanEdit() Then Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية تعديل الحركات.")

            ' Blank cells become empty text, 0 or False, and texts are trimmed.
            Dim record As New SilaProjectItemRecord With {
                .ProjectItemID = SilaDimensionTags.ToId(row("ProjectItemID")),
                .ProjectID = itemsProjectId,
                .ItemNo = CellText(row("ItemNo")),
                .ItemName = CellText(row("ItemName")),
                .PlannedCost = CellAmount(row("PlannedCost")),
                .Note = CellText(row("Note")),
                .SortOrder = If(IsDBNull(row("SortOrder")), 0, Convert.ToInt32(row("SortOrder"), Globalization.CultureInfo.InvariantCulture)),
                .HideItem = (Not IsDBNull(row("HideItem"))) AndAlso Convert.ToBoolean(row("HideItem"), Globalization.CultureInfo.InvariantCulture)}
            Dim forInsert As Boolean = (record.ProjectItemID = 0)
            ' The record's ID, number and sort order are read back after SaveItem and copied into
            ' the row, so the next validation of a row saved as ID 17 updates item 17 instead of
            ' inserting again.
            SilaProjectItemService.SaveItem(Cs(), record, MedicalClinicalSql.UserNo())
            row("ProjectItemID") = record.ProjectItemID
            row("ItemNo") = record.ItemNo
            row("SortOrder") = record.SortOrder
            ' The history entry shows the planned cost with three decimals in invariant format.
            TelvaBexModule.SetUserHistory(0L, itemsProjectId, If(forInsert, "إضافة بند مشروع", "تعديل بند مشروع"),
                (If(forInsert, "إضافة البند [ ", "تعديل البند [ ")) & record.ProjectItemID & " - " & record.ItemName.Trim() &
                " ] للمشروع [ " & ProjectName.Text.Trim() & " ] بمخطط " & record.PlannedCost.ToString("#,##0.000", Globalization.CultureInfo.InvariantCulture) & " عند الساعة: " & Now & " ")
            StatusLabel.Text = "حُفظ البند «" & record.ItemName.Trim() & "»."
        Catch ex As Exception
            e.Valid = False
            e.ErrorText = ex.Message
        End Try
    End Sub

    Private Sub ItemsInvalidRow(sender As Object, e As DevExpress.XtraGrid.Views.Base.InvalidRowExceptionEventArgs) Handles ItemsView.InvalidRowException
        ' NoAction stops the grid's own error handling; the message goes to the status line and to
        ' a dialog telling the user to fix the row or press Esc.
        e.ExceptionMode = DevExpress.XtraEditors.Controls.ExceptionMode.NoAction
        StatusLabel.Text = e.ErrorText
        XtraMessageBox.Show(Me, e.ErrorText & Environment.NewLine & "صحّح البند أو اضغط Esc للتراجع عنه.", Text,
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Private Sub ItemsRowUpdated(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowObjectEventArgs) Handles ItemsView.RowUpdated
        ' Runs after a row has been accepted, so the totals include the item just saved.
        UpdateItemsTotals()
    End Sub

    ' تعكس مجاميع البنود في الحقول وفي سجل المشروع المعروض؛ البند غير المحفوظ لا يُحسب
    Private Sub UpdateItemsTotals()
        Dim table As System.Data.DataTable = TryCast(ItemsGrid.DataSource, System.Data.DataTable)
        If table Is Nothing OrElse itemsProjectId = 0 Then Return

        Dim count As Integer = 0
        Dim total As Decimal = 0D
        ' Counts only saved items (ID not 0) that are neither deleted nor detached; two saved
        ' items at 1000 and 500 plus an unsaved new row give a count of 2 and a total of 1500.
        For Each r As System.Data.DataRow In table.Rows
            If r.RowState = DataRowState.Deleted OrElse r.RowState = DataRowState.Detached Then Continue For
            If SilaDimensionTags.ToId(r("ProjectItemID")) = 0 Then Continue For
            count += 1
            total += CellAmount(r("PlannedCost"))
        Next

        ' With any saved items the total also overwrites EstimatedCost and locks it; with none the
        ' lock is lifted but EstimatedCost keeps its value.
        PlannedTotal.EditValue = If(count > 0, DirectCast(total, Object), Nothing)
        If count > 0 Then EstimatedCost.EditValue = total
        ApplyEstimatedCostLock(count > 0)

        ' The project's own grid row is updated as well, so refocusing it later shows the new
        ' count and total without a reload.
        Dim rowHandle As Integer = View.LocateByValue("ProjectID", CObj(itemsProjectId))
        Dim row As System.Data.DataRow = If(rowHandle >= 0, View.GetDataRow(rowHandle), Nothing)
        If row Is Nothing Then Return
        If row.Table.Columns.Contains("ItemCount") Then row("ItemCount") = count
        If row.Table.Columns.Contains("PlannedTotal") Then row("PlannedTotal") = If(count > 0, DirectCast(total, Object), DBNull.Value)
        If count > 0 Then row("EstimatedCost") = total
    End Sub

    Private Shared Function CellText(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture).Trim()
    End Function

    Private Shared Function CellAmount(value As Object) As Decimal
        ' A blank cell counts as 0, so a cleared planned cost adds nothing to the total.
        If value Is Nothing OrElse IsDBNull(value) Then Return 0D
        Return Convert.ToDecimal(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Unsaved rows (ID 0) are dropped from the grid with no confirmation and no database call;
    ''' saved ones are confirmed, deleted through the service and logged, then removed locally.
    ''' </summary>
    Private Sub DeleteFocusedItem()
        Dim rowHandle As Integer = ItemsView.FocusedRowHandle
        If rowHandle < 0 Then Return
        Dim row As System.Data.DataRow = ItemsView.GetDataRow(rowHandle)
        If row Is Nothing Then Return
        Dim itemId As Long = SilaDimensionTags.ToId(row("ProjectItemID"))
        Dim itemName As String = CellText(row("ItemName"))
        Try
            If Not CanDelete() Then Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية حذف الحركات.")
            If itemId = 0 Then
                ItemsView.DeleteRow(rowHandle)
                Return
            End If
            If XtraMessageBox.Show(Me, "هل تريد حذف البند «" & itemName & "»؟", Text,
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> Windows.Forms.DialogResult.Yes Then Return
            SilaProjectItemService.DeleteItem(Cs(), itemId, MedicalClinicalSql.UserNo())
            TelvaBexModule.SetUserHistory(0L, itemsProjectId, "حذف بند مشروع",
                "حذف البند [ " & itemId & " - " & itemName & " ] من المشروع [ " & ProjectName.Text.Trim() & " ] عند الساعة: " & Now & " ")
            ' Delete followed by AcceptChanges removes the row outright instead of leaving a
            ' pending deletion in the table.
            row.Delete()
            row.AcceptChanges()
            UpdateItemsTotals()
            StatusLabel.Text = "حُذف البند «" & itemName & "»."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message,
                "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmProject.DeleteFocusedItem",
                Me,
                ex.Message,
                MessageBoxIcon.Warning,
                "")
        End Try
    End Sub

    Private Sub ItemsKeyDown(sender As Object, e As KeyEventArgs) Handles ItemsView.KeyDown
        If PickerMode Then
            ' In picker mode Enter picks the focused item; in edit mode Delete removes it, but not
            ' while a cell editor is open, so Delete still edits the cell text.
            If e.KeyCode = Keys.Enter AndAlso ItemsView.RowCount > 0 Then
                e.Handled = True
                ReturnFocusedItem()
            End If
        ElseIf e.KeyCode = Keys.Delete AndAlso Not ItemsView.IsEditing AndAlso ItemsView.FocusedRowHandle >= 0 Then
            e.Handled = True
            DeleteFocusedItem()
        End If
    End Sub

    Private Sub ItemsDoubleClick(sender As Object, e As EventArgs) Handles ItemsView.DoubleClick
        If Not PickerMode Then Return
        Dim me_ As DevExpress.Utils.DXMouseEventArgs = TryCast(CObj(e), DevExpress.Utils.DXMouseEventArgs)
        If me_ Is Nothing Then Return
        Dim hit As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = ItemsView.CalcHitInfo(me_.Location)
        ' Only a double-click on an item row picks; other parts of the grid are ignored.
        If hit.InRow OrElse hit.InRowCell Then
            ReturnFocusedItem()
        End If
    End Sub

    ' قائمة صف البنود: حذف البند وإعادة تنبيهات البنود
    Private Sub ItemsPopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles ItemsView.PopupMenuShowing
        ' Adds entries only to a real row's menu; the row under the pointer is focused first so
        ' the delete entry acts on it.
        If PickerMode OrElse e.MenuType <> DevExpress.XtraGrid.Views.Grid.GridMenuType.Row OrElse e.HitInfo Is Nothing OrElse
           Not e.HitInfo.InRow OrElse e.HitInfo.RowHandle < 0 Then Return
        ItemsView.FocusedRowHandle = e.HitInfo.RowHandle
        Dim deleteItem As New DevExpress.Utils.Menu.DXMenuItem("حذف البند (Delete)",
            Sub(s, a) DeleteFocusedItem())
        deleteItem.SvgImage = BtnDelete.ImageOptions.SvgImage
        DirectCast(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items.Add(deleteItem)
        ' The reset entry appears only with edit rights and a bound project.
        If CanEdit() AndAlso itemsProjectId > 0 Then
            Dim resetItem As New DevExpress.Utils.Menu.DXMenuItem("إعادة تنبيهات البنود",
                Sub(s, a) ResetItemAlerts()) With {.BeginGroup = True}
            DirectCast(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items.Add(resetItem)
        End If
    End Sub

    ' إعادة تنبيهات بنود المشروع: يظهر التنبيه من جديد عند كل عتبة
    Private Sub ResetItemAlerts()
        Try
            ' The service returns how many items were reset, and that count goes to both the log
            ' and the status line.
            Dim count As Integer = SilaProjectItemService.ResetAlerts(Cs(), itemsProjectId)
            TelvaBexModule.SetUserHistory(0L, itemsProjectId, "إعادة تنبيهات البنود",
                "إعادة تنبيهات " & count & " بند للمشروع [ " & ProjectName.Text.Trim() & " ] عند الساعة: " & Now & " ")
            StatusLabel.Text = "أُعيدت تنبيهات " & count.ToString(Globalization.CultureInfo.InvariantCulture) & " بند: يظهر التنبيه من جديد عند كل عتبة (25، 50، 75، التجاوز)."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message,
                "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmProject.ResetItemAlerts",
                Me,
                ex.Message,
                MessageBoxIcon.Warning,
                "")
        End Try
    End Sub

    ' انحرافات البنود: نافذة غير مشروطة لا تحجب النافذة الآمرة
    Private Sub VarianceClick(sender As Object, e As EventArgs) Handles BtnVariance.Click
        If selectedId = 0 Then
            StatusLabel.Text = "اختر مشروعًا من السجل أولًا، ثم «انحرافات البنود»."
            Return
        End If
        ' Opens modeless, owned by this form and centered on it, for the selected project.
        Dim variance As New FrmProjectVariance With {
            .ConnectionString = ConnectionString,
            .InitialProjectID = selectedId,
            .InitialProjectName = ProjectName.Text.Trim()}
        VelratoFormPlacement.CenterOnOwner(variance, Me, False)
        variance.Show(Me)
    End Sub

#End Region

    Private Sub CustomerButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CustomerName.ButtonClick
        ' The delete button clears the customer pair; MarkDeleteButtonClick flags it, so
        ' CustomerClick consumes the following Click instead of opening the picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ClearPicker(CustomerName, CustomerTreeID)
            Return
        End If
        PickCustomer()
    End Sub

    Private Sub CustomerClick(sender As Object, e As EventArgs) Handles CustomerName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        PickCustomer()
    End Sub

    Private Sub CustomerKeyDown(sender As Object, e As KeyEventArgs) Handles CustomerName.KeyDown
        ' Keys are handled by the shared picker rules in HandlePickerKey.
        HandlePickerKey(e, CustomerName, CustomerTreeID, AddressOf PickCustomer)
    End Sub

    Private Sub PickCustomer()
        Using searchTree As New FrmSearchTree
            ' When a customer root is configured the search is limited to its direct children;
            ' otherwise it runs without that limit.
            If TelvaBexModule.TreeDr IsNot Nothing AndAlso TelvaBexModule.TreeDr.Table.Columns.Contains("TreeID_Customer") AndAlso Not IsDBNull(TelvaBexModule.TreeDr("TreeID_Customer")) Then
                searchTree.SQLConditional = "WHERE TreeParentID=" & Convert.ToInt64(TelvaBexModule.TreeDr("TreeID_Customer"), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
                searchTree.UseCardRoots(FrmSearchTree.CardRootMatch.DirectParent,
                    Convert.ToInt64(TelvaBexModule.TreeDr("TreeID_Customer"), Globalization.CultureInfo.InvariantCulture))
            End If
            searchTree.ChildOnly = False
            searchTree.SubLedgerRole = VelratoSubLedgerPickRole.Party
            searchTree.SubLedgerTypeHint = "Customer"
            searchTree.ShowDialog(Me)
            ' A returned TreeID of 0 means the search was cancelled, and the current customer is
            ' left unchanged.
            If searchTree.TreeID = 0 Then Exit Sub
            CustomerTreeID.Text = searchTree.TreeID.ToString(Globalization.CultureInfo.InvariantCulture)
            CustomerName.Text = searchTree.TreeName
        End Using
    End Sub

    Private Sub TreeCostButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ClearPicker(TreeCostName, DefaultTreeCostID)
            Return
        End If
        PickTreeCost()
    End Sub

    Private Sub TreeCostClick(sender As Object, e As EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        PickTreeCost()
    End Sub

    Private Sub TreeCostKeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        HandlePickerKey(e, TreeCostName, DefaultTreeCostID, AddressOf PickTreeCost)
    End Sub

    ' اختيار مركز التكلفة الافتراضي للمشروع من شاشة مراكز التكلفة
    Private Sub PickTreeCost()
        ' Without the cost-center licence the editor is disabled, and clicks or keys do nothing.
        If Not TreeCostName.Enabled Then Return
        Using treeCost As New FrmTreeCost()
            treeCost.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
            treeCost.ShowDialog(Me)
            ' A returned 0 means nothing was picked, and the current cost center is left
            ' unchanged.
            If treeCost.ReturnedNo = 0 Then Exit Sub
            DefaultTreeCostID.Text = treeCost.ReturnedNo.ToString(Globalization.CultureInfo.InvariantCulture)
            TreeCostName.Text = treeCost.ReturnedName
        End Using
    End Sub

    Private Sub BranchButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles BranchName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ClearPicker(BranchName, BranchID)
            Return
        End If
        PickBranch()
    End Sub

    Private Sub BranchClick(sender As Object, e As EventArgs) Handles BranchName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        PickBranch()
    End Sub

    Private Sub BranchKeyDown(sender As Object, e As KeyEventArgs) Handles BranchName.KeyDown
        HandlePickerKey(e, BranchName, BranchID, AddressOf PickBranch)
    End Sub

    Private Sub PickBranch()
        Using branch As New FrmBranch()
            ' The branch picker gets this form's connection and a tool-window border; a returned 0
            ' leaves the current branch unchanged.
            branch.ConnectionString = ConnectionString
            branch.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
            branch.ShowDialog(Me)
            If branch.ReturnedNo = 0 Then Exit Sub
            BranchID.Text = branch.ReturnedNo.ToString(Globalization.CultureInfo.InvariantCulture)
            BranchName.Text = branch.ReturnedName
        End Using
    End Sub

    Private Shared Sub HandlePickerKey(e As KeyEventArgs, nameEditor As DevExpress.XtraEditors.ComboBoxEdit, idEditor As DevExpress.XtraEditors.TextEdit, pick As Action)
        ' Enter on an empty field, or Up or Down, opens the picker; Backspace or Delete clears the
        ' name and the hidden ID together.
        If (e.KeyCode = Keys.Enter AndAlso nameEditor.Text.Trim() = "") OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            e.Handled = True
            pick()
        ElseIf e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            e.Handled = True
            ClearPicker(nameEditor, idEditor)
        End If
    End Sub

    Private Shared Sub ClearPicker(nameEditor As DevExpress.XtraEditors.ComboBoxEdit, idEditor As DevExpress.XtraEditors.TextEdit)
        ' Name and ID are always cleared together, and IdValue then reads the empty ID as 0.
        nameEditor.Text = ""
        idEditor.Text = ""
    End Sub

End Class
