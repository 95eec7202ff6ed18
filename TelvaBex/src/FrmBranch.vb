' Maintains company branches: it reads them from VelratoBranchService into a grid, loads the
' focused row into the editors, and saves or deletes through the same service. In picker mode it
' becomes a selection dialog that returns ReturnedNo and ReturnedName. The field selectedId holds
' the shared state: 0 means a new, unsaved record and a positive value means the branch being
' edited, and save, delete, setup and refresh all read it. After each change the code invalidates
' VelratoBranchScope, clears the session cache where needed, and calls ReloadBranches, which
' re-reads the list and refocuses the affected branch. Each lookup pairs a name combo with an id
' text box through IdEditorOf, and saving reads only the id boxes.
Option Explicit On


Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraPrinting
Imports ZaldaTor.Core
Imports System.IO
Imports System.Globalization

Public Class FrmBranch

    Public Sub New()
        InitializeComponent()
        ' The lambda runs each time SaveStatus asks, so it always reflects the current selectedId.
        ' For example, 42 gives "42", and an unsaved record (0) gives "".
        SaveStatus.RecordIdentity = Function() If(selectedId > 0, selectedId.ToString(CultureInfo.InvariantCulture), "")
    End Sub

    Public Property ConnectionString As String = ""
    Public Property PickerMode As Boolean
    ''' <summary>
    ''' A value of 0 means nothing was chosen. Load and Escape both reset it, so a caller can test
    ''' for 0 after the dialog closes.
    ''' </summary>
    Public Property ReturnedNo As Long
    Public Property ReturnedName As String = ""

    ''' <summary>
    ''' Holds 0 while a new branch is being entered. LoadFocusedRow sets it to the row's BranchID,
    ''' and a save sets it to the id the service returns.
    ''' </summary>
    Private selectedId As Long

    ''' <summary>
    ''' Resolved again on every call rather than cached, so each service call sees the current value
    ''' of ConnectionString.
    ''' </summary>
    Private Function Cs() As String
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString(ConnectionString)
    End Function

    ''' <summary>
    ''' Outside picker mode this permission gates opening the form, and it also gates adding a new
    ''' branch in SaveBranchClick.
    ''' </summary>
    Private Shared Function CanOpen() As Boolean
        Return SilaPermissionEvaluator.CanExecuteLegacyField("BarBranch", False)
    End Function

    ''' <summary>
    ''' Required only when saving over an existing branch (selectedId &gt; 0).
    ''' </summary>
    Private Shared Function CanEdit() As Boolean
        Return SilaPermissionEvaluator.CanExecuteLegacyField("ChEditHaraka", False)
    End Function

    Private Shared Function CanDelete() As Boolean
        Return SilaPermissionEvaluator.CanExecuteLegacyField("ChDeleteHaraka", False)
    End Function

    Private Sub BranchFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A FixedToolWindow border switches on picker mode by itself, the same convention Pick
        ' uses when it opens FrmTreeCost as a chooser.
        If FormBorderStyle = FormBorderStyle.FixedToolWindow Then PickerMode = True

        ' Cleared on each load so a reused instance cannot hand back the previous selection.
        ReturnedNo = 0
        ReturnedName = ""

        ' In picker mode only the grid stays usable, because the editors, the command buttons and
        ' the save bar are all hidden.
        If PickerMode Then
            Me.Text = "الإعدادات | اختيار فرع"
            HeaderLabel.Text = "اختيار فرع"
            DescriptionLabel.Text = "انقر على الفرع مرتين أو اضغط Enter لاختياره."
            EditorsGroup.Visible = False
            CommandPanel.Visible = False
            SaveStatus.Visible = False
            StatusLabel.Text = "الفروع المخفية لا تظهر هنا. Esc للإغلاق دون اختيار."
        End If

        ' مركز التكلفة الافتراضي يتطلب ترخيص مراكز التكلفة.
        If Not VelratoModuleAccessService.ScopeAvailable("CostCenters") Then
            TreeCostName.Enabled = False
            TreeCostName.ToolTip = "يتطلب ترخيص مراكز التكلفة."
        End If

        ' النقل والتهيئة وترتيب الدفاتر لمن يملك صلاحيتها فقط.
        BtnMigrate.Visible = Not PickerMode AndAlso FrmBranchMigrate.CanUse()
        ' Arranging the books shares the setup wizard's CanUse check, so both buttons appear or
        ' vanish together.
        BtnSetupBranch.Visible = Not PickerMode AndAlso FrmBranchSetupWizard.CanUse()
        BtnArrangeBooks.Visible = Not PickerMode AndAlso FrmBranchSetupWizard.CanUse()
    End Sub

    Private Sub ArrangeBooksClick(sender As Object, e As EventArgs) Handles BtnArrangeBooks.Click
        ' The summary can span several lines, and only its first non-empty line goes to the status
        ' label. For example, "Done" followed by a blank line and "3 books" shows "Done". An empty
        ' summary leaves the label unchanged.
        Dim summary = FrmBranchSetupWizard.ArrangeMainBranchBooks(Me, Cs(), True)
        If summary <> "" Then StatusLabel.Text = summary.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)(0)
    End Sub

    Private Sub SetupBranchClick(sender As Object, e As EventArgs) Handles BtnSetupBranch.Click
        ' The wizard needs a stored branch id, so an unsaved record (0) is refused with a hint.
        If selectedId = 0 Then
            StatusLabel.Text = "احفظ الفرع أو اختره من القائمة أولًا، ثم اضغط «تهيئة الفرع»."
            Return
        End If
        OpenSetupWizard(selectedId)
    End Sub

    ''' <summary>
    ''' Shared by the setup button and the prompt that follows a save. The caches are cleared and
    ''' the grid reloaded whatever the dialog returns, so cancelling also re-reads the list. Only OK
    ''' or Yes changes the status text.
    ''' </summary>
    Private Sub OpenSetupWizard(ByVal branchId As Long)
        Dim result As DialogResult
        Using wizard As New FrmBranchSetupWizard(branchId)
            result = wizard.ShowDialog(Me)
        End Using
        ' حدّث نطاق الفروع وذاكرة الجلسة، ثم أعد قراءة الفروع.
        VelratoBranchScope.Invalidate()
        VelratoReadOnlyDataLoader.ClearSessionCache()
        ReloadBranches(branchId)
        ' OK while a branch session is active tells the user to switch branches. OK without a
        ' session, or Yes, reports plain completion.
        If result = DialogResult.OK AndAlso SilaBranchSession.Active() Then
            StatusLabel.Text = "اكتملت تهيئة الفرع. للعمل فيه استعمل «تبديل الفرع» من شريط الحالة."
        ElseIf result = DialogResult.OK OrElse result = DialogResult.Yes Then
            StatusLabel.Text = "اكتملت تهيئة الفرع."
        End If
    End Sub

    Private Sub MigrateClick(sender As Object, e As EventArgs) Handles BtnMigrate.Click
        ' The form's own ConnectionString is passed unresolved, not through Cs.
        Using wizard As New FrmBranchMigrate
            wizard.ConnectionString = ConnectionString
            wizard.ShowDialog(Me)
        End Using
        ' Only the branch scope is invalidated here, and the grid is not reloaded after migration.
        VelratoBranchScope.Invalidate()
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order: schema readiness, then permission (skipped in picker mode),
    ''' then loading. Any exception shows the details dialog and closes the form.
    ''' </summary>
    Private Sub BranchFormShown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            If Not VelratoBranchService.SchemaReady(Cs()) Then
                Throw New System.InvalidOperationException("يلزم تطبيق تحديث قاعدة الشركة لإتاحة الفروع.")
            End If

            ' Picker mode skips the branch permission so that users who may not manage branches
            ' can still choose one.
            If Not PickerMode AndAlso Not CanOpen() Then
                Throw New System.UnauthorizedAccessException("عذرًا... ليس لديك صلاحية «الفروع».")
            End If

            ' Passing 0 loads the list without focusing a branch. Outside picker mode, NewBranch
            ' then puts the editors in add mode.
            ReloadBranches(0)

            If PickerMode Then
                Grid.Focus()
            Else
                NewBranch()
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBranch.BranchFormShown", Me, ex.Message, MessageBoxIcon.Warning, "")
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Nothing means no filtering. It applies only in picker mode and must be set before the form
    ''' is shown.
    ''' </summary>
    Public Property PickerFilterIds As HashSet(Of Long)

    Private Sub ReloadBranches(ByVal focusId As Long)
        ' The flag is True when editing and False in picker mode.
        Dim data = VelratoBranchService.ReadBranches(Cs(), Not PickerMode)

        ' وضع الاختيار: تظهر فقط الفروع المحددة بدل كل فروع الشركة.
        If PickerMode AndAlso PickerFilterIds IsNot Nothing Then
            ' The rows are copied to a list first because removing rows from the live collection
            ' while enumerating it would fail. For example, filter {3, 7} over rows 1, 3, 5, 7
            ' removes rows 1 and 5.
            For Each row In data.Rows.Cast(Of DataRow)().ToList()
                If Not PickerFilterIds.Contains(Convert.ToInt64(row("BranchID"), CultureInfo.InvariantCulture)) Then
                    data.Rows.Remove(row)
                End If
            Next
            ' Leaves the filtered table with no pending row changes before it is bound.
            data.AcceptChanges()
        End If

        Grid.DataSource = data
        ' A focusId of 0 leaves focus wherever the grid puts it after binding.
        If focusId > 0 Then LocateBranch(focusId)
    End Sub

    Private Sub LocateBranch(ByVal branchId As Long)
        ' A branch that is not in the list, for example because it was deleted or filtered out,
        ' returns InvalidRowHandle, and the editors keep their current contents.
        Dim rowHandle = View.LocateByValue("BranchID", branchId)
        If rowHandle <> DevExpress.XtraGrid.GridControl.InvalidRowHandle Then
            View.FocusedRowHandle = rowHandle
            View.MakeRowVisible(rowHandle)
            ' Loaded explicitly because focusing a row that is already focused raises no
            ' focus-change event.
            LoadFocusedRow()
        End If
    End Sub

    Private Sub FocusedBranchChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles View.FocusedRowChanged
        LoadFocusedRow()
    End Sub

    ''' <summary>
    ''' Clicking the focused row reloads it as well, which replaces any unsaved edits in the editors
    ''' with the stored values.
    ''' </summary>
    Private Sub BranchRowClick(sender As Object, e As RowClickEventArgs) Handles View.RowClick
        LoadFocusedRow()
    End Sub

    Private Sub LoadFocusedRow()
        ' The editors are hidden in picker mode, so there is nothing to fill.
        If PickerMode Then Return

        Dim row = View.GetFocusedDataRow()
        If row Is Nothing Then Return

        ' أثناء تعبئة الحقول تُطلَق أحداث التعديل. هذا الحاجز يجعلها تُنسب إلى فتح السجل
        ' نفسه لا إلى فعل المستخدم، فلا يبقى شريط الحفظ يطلب التخزين بعد فتح السجل مباشرة.
        Using SaveStatus.BeginLoading()
            selectedId = Convert.ToInt64(row("BranchID"), CultureInfo.InvariantCulture)

            BranchNo.Text = CellText(row, "BranchNo")
            BranchName.Text = CellText(row, "BranchName")
            BranchAddress.Text = CellText(row, "BranchAddress")
            BranchPhone.Text = CellText(row, "BranchPhone")
            BranchLogoPath.Text = CellText(row, "BranchLogoPath")

            ' IdText shows DBNull, 0 and negative ids as blank. For example, 15 gives "15" and 0
            ' gives "".
            DefaultStoreID.Text = IdText(row("DefaultStoreID"))
            StoreName.Text = CellText(row, "StoreName")
            DefaultTreeCostID.Text = IdText(row("DefaultTreeCostID"))
            TreeCostName.Text = CellText(row, "TreeCostName")
            DefaultKhazenaTreeID.Text = IdText(row("DefaultKhazenaTreeID"))
            KhazenaName.Text = CellText(row, "KhazenaName")
            InterBranchTreeID.Text = IdText(row("InterBranchTreeID"))
            InterBranchName.Text = CellText(row, "InterBranchName")

            IsMainBranch.Checked = Convert.ToBoolean(row("IsMainBranch"), CultureInfo.InvariantCulture)
            HideBranch.Checked = Convert.ToBoolean(row("HideBranch"), CultureInfo.InvariantCulture)

            BranchDetails.Text = CellText(row, "BranchDetails")

            StatusLabel.Text = "تعديل الفرع «" & BranchName.Text.Trim() & "». غيّر البيانات ثم التخزين (F10)."
        End Using
        ' حالة محفوظة لا يلزمها تخزين بعد فتحها.
        SaveStatus.ReportLoaded()
    End Sub

    ''' <summary>
    ''' Convert.ToString turns DBNull into "", so empty database columns leave the editors blank.
    ''' </summary>
    Private Shared Function CellText(ByVal row As DataRow, ByVal column As String) As String
        Return Convert.ToString(row(column), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Accepts Nothing, DBNull or any value convertible to Long, and shows only positive ids.
    ''' </summary>
    Private Shared Function IdText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Dim id = Convert.ToInt64(value, CultureInfo.InvariantCulture)
        Return If(id > 0, id.ToString(CultureInfo.InvariantCulture), "")
    End Function

    ''' <summary>
    ''' The reverse of IdText. Blank, non-numeric, zero or negative text gives 0, meaning no link.
    ''' For example, " 12 " gives 12, "abc" gives 0 and "-4" gives 0.
    ''' </summary>
    Private Shared Function IdValue(ByVal editor As TextEdit) As Long
        Dim id As Long
        If Long.TryParse(If(editor.Text, "").Trim(), Globalization.NumberStyles.Integer, CultureInfo.InvariantCulture, id) AndAlso id > 0 Then
            Return id
        End If
        Return 0
    End Function

    Private Sub NewBranch()
        Using SaveStatus.BeginLoading()
            ' Resetting selectedId to 0 is what turns the next save into an add.
            selectedId = 0
            ' Clears every text editor, including each lookup's name and id pair. The two check
            ' boxes are reset separately through Checked.
            For Each editor As BaseEdit In {BranchNo, BranchName, BranchAddress, BranchPhone, BranchLogoPath, DefaultStoreID, StoreName, DefaultTreeCostID, TreeCostName, DefaultKhazenaTreeID, KhazenaName, InterBranchTreeID, InterBranchName, BranchDetails}
                editor.Text = ""
            Next
            IsMainBranch.Checked = False
            HideBranch.Checked = False
            StatusLabel.Text = "أدخل اسم الفرع وبياناته ثم التخزين (F10). حفظ أول فرع ينشئ «الفرع الرئيسي» للمستندات القديمة ويفعّل الفروع."
            BranchName.Focus()
        End Using
        ' Runs after the loading scope ends so that the save bar records a new record rather than
        ' an edit.
        SaveStatus.ReportNew()
    End Sub

    Private Sub NewBranchClick(sender As Object, e As EventArgs) Handles BtnNew.Click
        NewBranch()
    End Sub

    Private Sub SaveBranchClick(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try
            ' Updating an existing branch needs the edit permission, while adding a new one needs
            ' the branch permission.
            If selectedId > 0 AndAlso Not CanEdit() Then
                Throw New System.UnauthorizedAccessException("عذرًا... ليس لديك صلاحية تعديل الحركات.")
            End If
            If selectedId = 0 AndAlso Not CanOpen() Then
                Throw New System.UnauthorizedAccessException("عذرًا... ليس لديك صلاحية «الفروع».")
            End If

            ' The links come only from the id boxes through IdValue. A name typed into a lookup
            ' combo without picking it is saved as 0.
            Dim record As New VelratoBranchRecord() With {
                .BranchID = selectedId,
                .BranchNo = BranchNo.Text,
                .BranchName = BranchName.Text,
                .BranchAddress = BranchAddress.Text,
                .BranchPhone = BranchPhone.Text,
                .BranchLogoPath = BranchLogoPath.Text,
                .DefaultStoreID = IdValue(DefaultStoreID),
                .DefaultTreeCostID = IdValue(DefaultTreeCostID),
                .DefaultKhazenaTreeID = IdValue(DefaultKhazenaTreeID),
                .InterBranchTreeID = IdValue(InterBranchTreeID),
                .IsMainBranch = IsMainBranch.Checked,
                .HideBranch = HideBranch.Checked,
                .BranchDetails = BranchDetails.Text
            }

            ' Captured before selectedId is replaced by the service result, because it decides the
            ' history text and the setup prompt further down.
            Dim isAdd = (selectedId = 0)
            ' The token returned here is handed to ReportSaved once the service call succeeds.
            Dim operation = SaveStatus.BeginOperation()
            Dim result = VelratoBranchService.SaveBranch(Cs(), record, MedicalClinicalSql.UserNo())
            ' Writing back the returned id and number moves a new branch into edit mode, so a
            ' second save updates it instead of adding again.
            selectedId = result.BranchID
            BranchNo.Text = result.BranchNo
            SaveStatus.ReportSaved(operation, "تم الحفظ")

            ' سجل العمليات.
            Dim savedName = record.BranchName.Trim()
            SetUserHistory(0, result.BranchID, If(isAdd, "إضافة فرع", "تعديل فرع"), If(isAdd, "إضافة الفرع [ ", "تعديل بيانات الفرع [ ") & result.BranchID & " - " & savedName & " ]  عند الساعة: " & Now() & " ")

            ' Scope and session cache are cleared before the reload so the grid and later screens
            ' see the saved branch.
            VelratoBranchScope.Invalidate()
            VelratoReadOnlyDataLoader.ClearSessionCache()
            ReloadBranches(result.BranchID)

            Dim message = "حُفظ الفرع «" & savedName & "» بالكود " & result.BranchNo & "."
            ' Each flag on the result appends one sentence to the status message, and some also
            ' write their own history entry.
            If result.CreatedMainBranch Then
                message &= " أُنشئ «الفرع الرئيسي» للمستندات السابقة."
                SetUserHistory(0, result.BranchID, "إنشاء الفرع الرئيسي", "إنشاء الفرع الرئيسي آليًا مع حفظ أول فرع عند الساعة: " & Now() & " ")
            End If
            If result.EnabledBranches Then
                message &= " فُعِّل إعداد الفروع للشركة؛ حدّد لكل مستخدم فرعه من «المستخدمين»."
                SetUserHistory(0, result.BranchID, "تفعيل الفروع", "تفعيل إعداد الفروع للشركة مع حفظ أول فرع عند الساعة: " & Now() & " ")
                ' إعدادات الجلسة تغيّرت؛ اقرأها من جديد.
                VelratoReadOnlyDataLoader.ClearSessionCache()
            End If
            ' A blocked enable only adds an explanation to the message and changes nothing else.
            If result.LicenceBlockedEnable Then
                message &= " لم يُفعَّل إعداد الفروع للشركة لأنه يحتاج ترخيص إدارة الفروع."
            End If
            ' إن لم تكن للمستخدم جلسة فرع بعد، تبدأ جلسته الآن.
            If Not SilaBranchSession.Active() AndAlso SilaBranchSession.ActivateAfterSetup() Then
                message &= " بدأت جلستك في «" & TelvaBexModule.CurrentBranchName & "»؛ الشاشات التي تُفتح من الآن تعرض الفرع."
                ' حدّث النوافذ الرئيسية المفتوحة لتعرض جلسة الفرع.
                For Each mainForm In Application.OpenForms.OfType(Of FrmMain)().ToArray()
                    mainForm.RefreshBranchSession()
                Next
            End If
            StatusLabel.Text = message

            ' اقتراح تهيئة الفرع الجديد بعد حفظه؛ التهيئة لاحقًا ممكنة من زر المعالج نفسه.
            If isAdd AndAlso Not record.IsMainBranch AndAlso BtnSetupBranch.Visible Then
                ' The prompt repeats the save message and appears only for a newly added, non-main
                ' branch while the setup button is visible. Answering Yes runs OpenSetupWizard,
                ' which reloads the list again.
                If XtraMessageBox.Show(Me, message & Environment.NewLine & Environment.NewLine &
                                       "هل تهيّئ الفرع الآن (دفاتره ومخزنه ومركز تكلفته وأدواره ومستخدموه)؟",
                                       "تهيئة الفرع", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    OpenSetupWizard(result.BranchID)
                End If
            End If
        Catch ex As Exception
            ' If the failure happens after SaveBranch returns, selectedId and BranchNo already
            ' hold the saved values.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBranch.SaveBranchClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub DeleteBranchClick(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' There is nothing to delete until a branch is loaded from the list.
        If selectedId = 0 Then
            StatusLabel.Text = "اختر فرعًا من القائمة أولًا."
            Return
        End If
        Try
            If Not CanDelete() Then
                Throw New System.UnauthorizedAccessException("عذرًا... ليس لديك صلاحية حذف الحركات.")
            End If

            ' The name is captured before ReloadBranches and NewBranch clear the editors, because
            ' both the history entry and the final status use it.
            Dim deletedName = BranchName.Text.Trim()
            If XtraMessageBox.Show(Me, "هل تريد حذف الفرع «" & deletedName & "»؟", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return

            ' Copied because NewBranch resets selectedId to 0.
            Dim branchId = selectedId
            VelratoBranchService.DeleteBranch(Cs(), branchId, MedicalClinicalSql.UserNo())
            VelratoBranchScope.Invalidate()
            SetUserHistory(0, branchId, "حذف فرع", "حذف الفرع [ " & branchId & " - " & deletedName & " ]  عند الساعة: " & Now() & " ")
            ReloadBranches(0)
            NewBranch()
            ' Set last so that it replaces the hint NewBranch writes to the status label.
            StatusLabel.Text = "حُذف الفرع «" & deletedName & "»."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBranch.DeleteBranchClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reached only through F5. It re-reads the list, keeps the current branch focused, and reports
    ''' any failure in the status label instead of a dialog.
    ''' </summary>
    Private Sub RefreshBranches()
        Try
            ReloadBranches(selectedId)
            StatusLabel.Text = "حُدِّثت قائمة الفروع."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmBranch.RefreshBranches", ex.Message)
        End Try
    End Sub

    Private Sub PrintBranchesClick(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Try
            ' The link is bound to the grid, laid out right to left, and framed before
            ' CreateDocument builds the pages for the viewer.
            Dim printing As New PrintingSystem
            Dim link As New PrintableComponentLink(printing)
            printing.Links.Add(link)
            link.Component = Grid
            SilaGridPrint.PrepareRightToLeft(link)
            link.RightToLeftLayout = True
            VelratoReportFrame.Apply(link, BuildPrintFrame())

            printing.ExportOptions.PrintPreview.DefaultFileName = "الفروع"
            link.CreateDocument()

            Using report As New FrmReport
                report.docViewer.DocumentSource = link
                report.docViewer.Refresh()
                report.DocumentTitel = "الفروع"
                report.ShowDialog(Me)
            End Using
            ' Logged only after the preview dialog closes without an exception.
            SetUserHistory(0, 0, "طباعة الفروع", "طباعة سجل الفروع عند الساعة: " & Now() & " ")
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBranch.PrintBranchesClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' The frame carries the title, the printing user and time, and the grid's active filter, so
    ''' the printout shows which rows were included.
    ''' </summary>
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        Dim frame As New VelratoReportFrameInfo() With {
            .Title = "الفروع",
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        frame.AddGridFilter(Grid)
        Return frame
    End Function

    ''' <summary>
    ''' With no focused row nothing happens. Otherwise the id and trimmed name are stored and the
    ''' form closes with OK.
    ''' </summary>
    Private Sub ReturnFocusedBranch()
        Dim row = View.GetFocusedDataRow()
        If row Is Nothing Then Return
        ReturnedNo = Convert.ToInt64(row("BranchID"), CultureInfo.InvariantCulture)
        ReturnedName = Convert.ToString(row("BranchName"), CultureInfo.InvariantCulture).Trim()
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub GridDoubleClick(sender As Object, e As EventArgs) Handles View.DoubleClick
        If Not PickerMode Then Return
        Dim args = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
        If args Is Nothing Then Return
        ' Only a hit on a row or cell returns a branch, so double-clicks on headers or empty grid
        ' space are ignored.
        Dim hit = View.CalcHitInfo(args.Location)
        If hit.InRow OrElse hit.InRowCell Then ReturnFocusedBranch()
    End Sub

    Private Sub GridKeyDown(sender As Object, e As KeyEventArgs) Handles View.KeyDown
        ' Enter returns a branch only when the list has rows, and it is marked handled so the grid
        ' does not process it as well.
        If PickerMode AndAlso e.KeyCode = Keys.Enter AndAlso View.RowCount > 0 Then
            e.Handled = True
            ReturnFocusedBranch()
        End If
    End Sub

    Private Sub BranchFormKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the form in either mode and clears the returned values, so a picker caller
        ' sees 0.
        If e.KeyCode = Keys.Escape Then
            ReturnedNo = 0
            ReturnedName = ""
            Me.Close()
        ElseIf Not PickerMode Then
            ' The function keys apply only in edit mode and drive the same handlers as the
            ' buttons, so the permission checks still run.
            Select Case e.KeyCode
                Case Keys.F10 : e.Handled = True : BtnSave.PerformClick()
                Case Keys.F11 : e.Handled = True : BtnDelete.PerformClick()
                Case Keys.F1 : e.Handled = True : BtnNew.PerformClick()
                Case Keys.F12 : e.Handled = True : BtnPrint.PerformClick()
                Case Keys.F5 : e.Handled = True : RefreshBranches()
            End Select
        End If
    End Sub

    Private Sub PickerButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles _
        StoreName.ButtonClick, TreeCostName.ButtonClick, KhazenaName.ButtonClick, InterBranchName.ButtonClick
        Dim editor = CType(sender, ComboBoxEdit)
        ' The delete and plus buttons set a mark that the Click handler consumes, so the click
        ' that follows a button press does not also open the chooser.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ClearPicker(editor, IdEditorOf(editor))
        ElseIf e IsNot Nothing AndAlso e.Button IsNot Nothing AndAlso e.Button.Kind = ButtonPredefines.Plus Then
            ' زر + ينشئ الحساب الجاري للفرع، ولا يفتح الاختيار بعده.
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ' The plus button creates the inter-branch account whichever lookup raised it, and it
            ' fills only that pair.
            CreateInterBranchAccount()
        Else
            Pick(editor)
        End If
    End Sub

    Private Sub PickerClick(sender As Object, e As EventArgs) Handles StoreName.Click, TreeCostName.Click, KhazenaName.Click, InterBranchName.Click
        ' Skips the chooser when this click belongs to a delete or plus button press that was just
        ' handled.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        Pick(CType(sender, ComboBoxEdit))
    End Sub

    Private Sub PickerKeyDown(sender As Object, e As KeyEventArgs) Handles StoreName.KeyDown, TreeCostName.KeyDown, KhazenaName.KeyDown, InterBranchName.KeyDown
        Dim editor = CType(sender, ComboBoxEdit)
        ' Enter opens the chooser only when the combo is empty. Up and Down always open it, Back
        ' and Delete clear both name and id, and any other key passes through.
        If (e.KeyCode = Keys.Enter AndAlso editor.Text.Trim() = "") OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            e.Handled = True
            Pick(editor)
        ElseIf e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            e.Handled = True
            ClearPicker(editor, IdEditorOf(editor))
        End If
    End Sub

    ''' <summary>
    ''' Any editor that is not one of the first three maps to the inter-branch id box.
    ''' </summary>
    Private Function IdEditorOf(ByVal nameEditor As ComboBoxEdit) As TextEdit
        If nameEditor Is StoreName Then Return DefaultStoreID
        If nameEditor Is TreeCostName Then Return DefaultTreeCostID
        If nameEditor Is KhazenaName Then Return DefaultKhazenaTreeID
        Return InterBranchTreeID
    End Function

    Private Sub Pick(ByVal nameEditor As ComboBoxEdit)
        ' A disabled lookup opens nothing, for example the cost center lookup without its licence.
        If Not nameEditor.Enabled Then Return
        If nameEditor Is StoreName Then
            Using search As New FrmSearch
                ' The columns are aliased i, no and name, the shape this search form reads.
                search.Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore"
                search.GridView1.Columns.ColumnByName("colName").Caption = "اسم المخـزن"
                search.ShowDialog(Me)
                ' A ReturnedNo or TreeID of 0 means the chooser was closed without a choice, and
                ' the fields are left as they were.
                If search.ReturnedNo = 0 Then Return
                DefaultStoreID.Text = search.ReturnedNo.ToString(CultureInfo.InvariantCulture)
                StoreName.Text = search.ReturnedName
            End Using
        ElseIf nameEditor Is TreeCostName Then
            Using costCenters As New FrmTreeCost
                costCenters.FormBorderStyle = FormBorderStyle.FixedToolWindow
                costCenters.ShowDialog(Me)
                If costCenters.ReturnedNo = 0 Then Return
                DefaultTreeCostID.Text = costCenters.ReturnedNo.ToString(CultureInfo.InvariantCulture)
                TreeCostName.Text = costCenters.ReturnedName
            End Using
        Else
            Using accounts As New FrmSearchTree
                ' Restricts the treasury and inter-branch choices to accounts that are no
                ' account's parent, that is, leaf accounts.
                accounts.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
                accounts.ChildOnly = False
                accounts.ShowDialog(Me)
                If accounts.TreeID = 0 Then Return
                IdEditorOf(nameEditor).Text = accounts.TreeID.ToString(CultureInfo.InvariantCulture)
                nameEditor.Text = AccountDisplayName(accounts.TreeID, accounts.TreeName)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The new account is written only into the inter-branch editors, and the branch is linked to
    ''' it when the card is saved.
    ''' </summary>
    Private Sub CreateInterBranchAccount()
        ' حساب الفرع الجاري يُنشأ داخل دليل الحسابات الواحد لكل الفروع. لا يُربط الحساب
        ' الجديد إلا حين تُخزَّن بطاقة الفرع.
        If BranchName.Text.Trim() = "" Then
            StatusLabel.Text = "أدخل اسم الفرع أولًا، ثم أنشئ حسابه الجاري."
            BranchName.Focus()
            Return
        End If

        Dim parentTreeId As Long
        Using accounts As New FrmSearchTree
            accounts.Text = "اختيار الحساب الأب لحساب جاري الفرع"
            ' The parent list adds a TreeParentName column built as the parent's number and name,
            ' or the account's own name when it has no parent.
            accounts.SQLQuery = "SELECT *, ISNULL( (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeParentID), TreeName) AS TreeParentName FROM TblTree a WHERE TreeID IN (SELECT TreeID FROM TblTree) "
            accounts.ChildOnly = False
            accounts.ShowDialog(Me)
            parentTreeId = accounts.TreeID
        End Using
        ' A TreeID of 0 means no parent was chosen, so no account card opens.
        If parentTreeId = 0 Then Return

        Dim newTreeId As Long
        ' The card is preset with the chosen parent, a name built from the branch name, and a
        ' fixed account type.
        Using card = SilaAccountScreens.CreateCard("")
            card.TempParentTreeID = parentTreeId
            card.TempTreeName = "جاري " & BranchName.Text.Trim()
            card.TempTreeType = "ميزانية"
            newTreeId = SilaAccountScreens.ShowForCreation(card, Me)
        End Using

        ' ShowForCreation returns 0 or less when no account was created, and the editors stay
        ' unchanged.
        If newTreeId > 0 Then
            InterBranchTreeID.Text = newTreeId.ToString(CultureInfo.InvariantCulture)
            InterBranchName.Text = AccountDisplayName(newTreeId, "")
            StatusLabel.Text = "أُنشئ الحساب الجاري «" & InterBranchName.Text & "». احفظ الفرع (F10) لربطه."
        End If
    End Sub

    ''' <summary>
    ''' Builds "number-name" from the account row. For example, TreeNum 1201 and TreeName "Cash"
    ''' give "1201-Cash". An empty result or any exception falls back to the given name, and a
    ''' Nothing fallback becomes "".
    ''' </summary>
    Private Function AccountDisplayName(ByVal treeId As Long, ByVal fallback As String) As String
        Try
            Dim fullName As String = Convert.ToString(OBJ.GetValue("SELECT TreeNum + '-' + TreeName AS AccountName FROM TblTree WHERE TreeID=" & treeId.ToString(CultureInfo.InvariantCulture), "AccountName"), CultureInfo.InvariantCulture).Trim()
            If fullName.Length > 0 Then Return fullName
        Catch
        End Try

        Return If(fallback, "")
    End Function

    ''' <summary>
    ''' Clears a lookup's name and id together so the two cannot disagree when the record is saved.
    ''' </summary>
    Private Shared Sub ClearPicker(ByVal nameEditor As ComboBoxEdit, ByVal idEditor As TextEdit)
        nameEditor.Text = ""
        idEditor.Text = ""
    End Sub

    Private Sub LogoButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles BranchLogoPath.ButtonClick
        ' The delete button clears only the stored name, and any copied file stays in rsc.
        If e.Button.Kind = ButtonPredefines.Delete Then
            BranchLogoPath.Text = ""
            Return
        End If

        Try
            ' يُختار ملف الشعار من أي موقع ثم يُنسخ إلى مجلد rsc ويُخزَّن اسم الملف مجردًا.
            Using search As New OpenFileDialog
                search.Filter = "ملفات الصور (*.jpg, *.jpeg, *.png)|*.jpg;*.jpeg;*.jpe;*.jfif;*.png"
                search.Title = "إخـتيـار شعار الفرع"
                If search.ShowDialog(Me) <> DialogResult.OK Then Return

                ' Only the bare file name is kept, and the image is copied into rsc under the
                ' startup folder with that name, overwriting any existing file of the same name.
                Dim filename As String = Path.GetFileName(search.FileName)
                Dim rscDir As String = Path.Combine(Application.StartupPath, "rsc")
                If Not Directory.Exists(rscDir) Then Directory.CreateDirectory(rscDir)

                Dim logoFile As String = Path.Combine(rscDir, filename)
                ' The paths are compared case-insensitively so that choosing a file already in rsc
                ' skips File.Copy, which fails when source and destination are the same file.
                If Not String.Equals(Path.GetFullPath(search.FileName), Path.GetFullPath(logoFile), StringComparison.OrdinalIgnoreCase) Then
                    File.Copy(search.FileName, logoFile, True)
                End If

                BranchLogoPath.Text = filename
                StatusLabel.Text = "نُسخ الشعار إلى مجلد البرنامج. احفظ الفرع (F10) لاعتماده."
            End Using
        Catch ex As Exception
            ' On any failure the logo field is emptied so the record does not keep a name whose
            ' copy may not exist.
            BranchLogoPath.Text = ""
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBranch.LogoButtonClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

End Class
