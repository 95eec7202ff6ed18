' Guides the user through setting up one existing branch: on load it asks SilaBranchSetupService
' for a plan and shows which of the branch's cost center, store, cashbox, document books, roles
' and users already exist and which would be created. The user edits the plan's grids across tab
' pages, and the review page rebuilds a summary from the current edits. Execute commits the grids,
' validates, confirms, and hands the whole plan to the service in one call. It then offers to move
' the company's shared books to the main branch. The _plan and _done fields decide which buttons
' are shown and what closing returns.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Text
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base

''' <summary>
''' معالج تهيئة الفرع: يقترح خطوة بخطوة لفرع واحد موجود ما ينقصه - مركز تكلفته ومخزنه
''' ودفتر كل مستند ببادئة محسوبة وفئات أصنافه، وأدواره ومستخدميه - ثم
''' ينشئه كله دفعة واحدة في خطوة «التنفيذ» النهائية في المراجعة. الاقتراح والتنفيذ في
''' <see cref="SilaBranchSetupService"/>.
''' </summary>
Partial Public Class FrmBranchSetupWizard
    Inherits XtraForm

    ''' <summary>
    ''' Id of the branch to set up; it is fixed at construction and read only by Propose in Load.
    ''' </summary>
    Private ReadOnly _branchId As Long
    ''' <summary>
    ''' Stays Nothing until Propose succeeds in Load, which is why the event handlers return early
    ''' when it is unset. The grids edit its Books, Groups and Users lists directly.
    ''' </summary>
    Private _plan As SilaBranchSetupService.SetupPlan
    ''' <summary>
    ''' Becomes True once Execute succeeds; from then on Back and Execute stay hidden or disabled,
    ''' the open-branch button is shown, and Esc closes with DialogResult.Yes.
    ''' </summary>
    Private _done As Boolean

    Public Sub New(ByVal branchId As Long)
        InitializeComponent()
        _branchId = branchId
    End Sub

    ''' <summary>
    ''' Decides whether the wizard may be offered. When User converts to zero, access is granted
    ''' without checks; otherwise both legacy fields BarBranch and BarSecurity must be executable.
    ''' Any exception during the check counts as no access.
    ''' </summary>
    Public Shared Function CanUse() As Boolean
        Try
            If CLng(OBJ.ToDec(User, Nothing)) = 0 Then Return True
            Return SilaPermissionEvaluator.CanExecuteLegacyField("BarBranch", False) AndAlso
                   SilaPermissionEvaluator.CanExecuteLegacyField("BarSecurity", False)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each call resolves the connection string again through the statements schema service; Load,
    ''' Execute and the book arrangement all use it.
    ''' </summary>
    Private Shared Function ConnectionString() As String
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString("")
    End Function

    Private Sub FrmBranchSetupWizard_Load(ByVal sender As Object, ByVal e As EventArgs) _
        Handles MyBase.Load

        ' Propose reports an unusable branch by throwing InvalidOperationException, whose message
        ' is shown before the form closes. Any other exception is not caught here.
        Try
            _plan = SilaBranchSetupService.Propose(ConnectionString(), _branchId)
        Catch ex As InvalidOperationException
            XtraMessageBox.Show(Me, ex.Message, "تهيئة الفرع",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Close()
            Return
        End Try

        ' The branch code is appended only when it is not empty, e.g. name X with code 12 gives "X
        ' (الكود 12)".
        BranchValue.Text = _plan.BranchName &
                           If(_plan.BranchNo <> "", "  (الكود " & _plan.BranchNo & ")", "")
        ShowState(BranchState, True, "الفرع المختار")

        CostCenterName.Text = _plan.CostCenterName
        ' Existing cost centers and stores keep their names, so their text boxes are locked. Only
        ' a name for one that will be created can be edited, and Execute copies it back into the
        ' plan.
        CostCenterName.Properties.ReadOnly = _plan.CostCenterID > 0
        ShowState(CostCenterState, _plan.CostCenterID > 0)

        StoreName.Text = _plan.StoreName
        StoreName.Properties.ReadOnly = _plan.StoreID > 0
        ShowState(StoreState, _plan.StoreID > 0)

        ' With a cashbox tree id the label shows that node's TreeNum and TreeName joined by a
        ' hyphen. Without one it shows a note, and the cashbox is marked optional instead of
        ' to-be-created.
        CashboxValue.Text =
            If(_plan.CashboxTreeID > 0,
               Convert.ToString(OBJ.GetValue(
                   "SELECT TreeNum + N'-' + TreeName AS N FROM TblTree " &
                   "WHERE TreeID=" & _plan.CashboxTreeID, "N")),
               "لم تُحدد في بطاقة الفرع")
        If _plan.CashboxTreeID > 0 Then
            ShowState(CashboxState, True)
        Else
            ShowState(CashboxState, False, "اختيارية؛ تُضاف لاحقًا")
        End If

        ' One category table feeds both the branch-wide picker and the per-book editor in the
        ' books grid. The comma separator matches the comma-joined id lists that ParseIds reads
        ' and that the change handler writes.
        Dim categories As DataTable = SilaBranchSetupService.ItemCategories(ConnectionString())
        For Each combo As RepositoryItemCheckedComboBoxEdit In {BranchCategories.Properties, BookCategoriesEdit}
            combo.DataSource = categories
            combo.ValueMember = "CategoryID"
            combo.DisplayMember = "DisplayName"
            combo.SeparatorChar = ","c
        Next
        ' With no categories at all, the branch picker is disabled and the hint says every item
        ' appears in the branch books.
        LabelBranchCategories.Enabled = categories.Rows.Count > 0
        BranchCategories.Enabled = categories.Rows.Count > 0
        If categories.Rows.Count = 0 Then
            BranchCategoriesHint.Text =
                "لا توجد فئات أصناف معرّفة في الشركة؛ تظهر كل الأصناف في دفاتر الفرع."
        End If

        ' The grids are bound to the plan's own lists, so cell edits change the BookPlan,
        ' GroupPlan and UserPlan objects that Execute later receives.
        GridBooks.DataSource = _plan.Books
        GridGroups.DataSource = _plan.Groups
        GridUsers.DataSource = _plan.Users

        Text = "تهيئة الفرع - " & _plan.BranchName
        ' Always starts at the first tab page, and the call also sets the buttons and the status
        ' line.
        ShowStep(0)
    End Sub

    ''' <summary>
    ''' Without a text, the label reads "exists, used as is" or "will be created". A given text
    ''' replaces that wording, but the colour still follows exists.
    ''' </summary>
    Private Shared Sub ShowState(ByVal label As LabelControl, ByVal exists As Boolean,
                                 Optional ByVal text As String = Nothing)
        label.Text = If(text, If(exists, "✓ موجود، يُستعمل كما هو", "＋ سيُنشأ"))
        label.Appearance.ForeColor =
            If(exists, DXSkinColors.ForeColors.Question, DXSkinColors.ForeColors.Information)
        label.Appearance.Options.UseForeColor = True
    End Sub

    ' فئات الفرع (الفئات التي يبيعها الفرع) تُطبق على كل دفاتر الأصناف الجديدة المقترحة،
    ' ويمكن تغيير دفتر وحده لاحقًا من الجدول.
    Private Sub BranchCategories_EditValueChanged(ByVal sender As Object,
                                                  ByVal e As EventArgs) _
        Handles BranchCategories.EditValueChanged

        ' Guards against the event firing before Load has a plan.
        If _plan Is Nothing Then Return
        ' Rebuilds the picker's value as a comma list of the ids ParseIds accepts, so every book
        ' receives the same normalized string.
        Dim ids As String = String.Join(",",
            SilaBranchSetupService.ParseIds(Convert.ToString(BranchCategories.EditValue,
                                                             CultureInfo.InvariantCulture)))
        ' An open cell editor is closed first so that its pending value is not written over the
        ' new list afterwards.
        ViewBooks.CloseEditor()
        ' Only new books that accept categories are overwritten; existing books and books without
        ' categories keep their value.
        For Each book As SilaBranchSetupService.BookPlan In _plan.Books _
                .Where(Function(b) b.AllowsCategories AndAlso Not b.Exists)
            book.CategoryIds = ids
        Next
        ' Redraws the grid so that the overwritten category lists become visible.
        GridBooks.RefreshDataSource()
    End Sub

    ' عمود الفئات يتحرر فقط للدفاتر الجديدة التي تقبل الفئات.
    Private Sub ViewBooks_ShowingEditor(ByVal sender As Object, ByVal e As CancelEventArgs) _
        Handles ViewBooks.ShowingEditor

        ' Editing is also cancelled when no row is focused or the focused row is not a BookPlan.
        If ViewBooks.FocusedColumn Is colBookCategories Then
            Dim book As SilaBranchSetupService.BookPlan =
                TryCast(ViewBooks.GetFocusedRow(), SilaBranchSetupService.BookPlan)
            e.Cancel = book Is Nothing OrElse Not book.AllowsCategories OrElse book.Exists
        End If
    End Sub

#Region "شريط الخطوات"

    Private Sub ShowStep(ByVal index As Integer)
        ' Clamps the index to the tab range; e.g. asking for 4 with four pages selects page 3, and
        ' -1 selects page 0.
        Steps.SelectedTabPageIndex = Math.Max(0, Math.Min(index, Steps.TabPages.Count - 1))
        SyncButtons()
    End Sub

    ''' <summary>
    ''' On the last page Next is hidden and Execute is shown until _done; before that Execute is
    ''' hidden.
    ''' </summary>
    Private Sub SyncButtons()
        Dim index As Integer = Steps.SelectedTabPageIndex
        BtnBack.Enabled = index > 0 AndAlso Not _done
        BtnNext.Visible = index < Steps.TabPages.Count - 1
        BtnExecute.Visible = index = Steps.TabPages.Count - 1 AndAlso Not _done
        BtnOpenBranch.Visible = _done
        ' Drops the first three characters of the page title, so every tab title must be at least
        ' three characters long.
        StatusLine.Text = "الخطوة " & (index + 1).ToString(CultureInfo.InvariantCulture) &
                          " من " & Steps.TabPages.Count.ToString(CultureInfo.InvariantCulture) &
                          ": " & Steps.SelectedTabPage.Text.Substring(3)
    End Sub

    Private Sub Steps_SelectedPageChanged(ByVal sender As Object,
                                          ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs) _
        Handles Steps.SelectedPageChanged

        ' Page changes during form setup, before a plan exists, only skip the work below.
        If _plan Is Nothing Then Return

        ' Commits the cell being edited and its row in all three grids, so that the role list and
        ' the summary built next see the latest values.
        ViewBooks.CloseEditor()
        ViewGroups.CloseEditor()
        ViewUsers.CloseEditor()
        ViewBooks.UpdateCurrentRow()
        ViewGroups.UpdateCurrentRow()
        ViewUsers.UpdateCurrentRow()
        If e.Page Is PageRoles Then RefreshRoleChoices()
        If e.Page Is PageReview Then SummaryMemo.Text = BuildSummary()

        SyncButtons()
    End Sub

    ' خيارات عمود دور المستخدم: الأدوار التي ستُنشأ (المختارة) ثم الأدوار الأصلية بلا تكرار.
    Private Sub RefreshRoleChoices()
        ' The list is rebuilt from scratch on every visit to the roles page. E.g. group A included
        ' with new name A2 and group B excluded gives A2, A, B; a source name equal to a new name
        ' appears once.
        RoleCombo.Items.Clear()
        For Each group As SilaBranchSetupService.GroupPlan In _plan.Groups.Where(Function(g) g.Include)
            RoleCombo.Items.Add(group.NewName)
        Next
        For Each group As SilaBranchSetupService.GroupPlan In _plan.Groups
            If Not RoleCombo.Items.Contains(group.SourceName) Then
                RoleCombo.Items.Add(group.SourceName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Cost center and store names are read from the text boxes, because the plan receives those
    ''' edits only in Execute.
    ''' </summary>
    Private Function BuildSummary() As String
        Dim text As New StringBuilder()
        text.AppendLine("الفرع: " & _plan.BranchName)
        text.AppendLine("مركز التكلفة: " & CostCenterName.Text.Trim() &
                        If(_plan.CostCenterID > 0, " (موجود)", " (جديد)"))
        text.AppendLine("المخزن: " & StoreName.Text.Trim() &
                        If(_plan.StoreID > 0, " (موجود)", " (جديد)"))

        ' Only included books that do not exist yet are listed; existing books are neither shown
        ' nor created.
        Dim books = _plan.Books.Where(Function(b) b.Include AndAlso Not b.Exists).ToList()
        text.AppendLine()
        text.AppendLine("الدفاتر الجديدة (" & books.Count.ToString(CultureInfo.InvariantCulture) & "):")
        For Each book As SilaBranchSetupService.BookPlan In books
            ' The category count comes from ParseIds on the book's stored list, and it is shown
            ' only for books that accept categories and have at least one category.
            Dim catCount As Integer = SilaBranchSetupService.ParseIds(book.CategoryIds).Count
            ' A blank prefix shows no number preview; otherwise
            ' VelratoDocumentNumbering.FormatNumber builds a preview of the first number from the
            ' prefix and the current year.
            text.AppendLine("  • " & book.Name &
                            If(book.Prefix.Trim() = "", "",
                               "  ← أول رقم " &
                               VelratoDocumentNumbering.FormatNumber(book.Prefix, 5,
                                                                  False, DateTime.Today.Year, 1)) &
                            If(book.AllowsCategories AndAlso catCount > 0,
                               "  ← " & catCount.ToString(CultureInfo.InvariantCulture) & " فئة أصناف", ""))
        Next

        Dim groups = _plan.Groups.Where(Function(g) g.Include).ToList()
        text.AppendLine()
        text.AppendLine("أدوار الفرع (" & groups.Count.ToString(CultureInfo.InvariantCulture) & "):")
        For Each group As SilaBranchSetupService.GroupPlan In groups
            text.AppendLine("  • " & group.NewName & "  (نسخة من «" & group.SourceName & "»)")
        Next

        ' Rows with a blank user name are ignored here, in ValidatePlan and in the empty-plan
        ' check, so leaving the name empty drops a row.
        Dim users = _plan.Users.Where(Function(u) Not String.IsNullOrWhiteSpace(u.UserName)).ToList()
        text.AppendLine()
        text.AppendLine("المستخدمون (" & users.Count.ToString(CultureInfo.InvariantCulture) & "):")
        For Each user As SilaBranchSetupService.UserPlan In users
            text.AppendLine("  • " & user.UserName.Trim() & "  ← " &
                            If(String.IsNullOrWhiteSpace(user.RoleName),
                               "بلا دور (لن يُنشأ)", user.RoleName))
        Next

        text.AppendLine()
        text.AppendLine("اضغط «تنفيذ التهيئة». يُنشأ كل ما سبق دفعة واحدة؛ وإن تعذر" &
                        " شيء لا يُنشأ شيء من الفرع.")
        Return text.ToString()
    End Function

#End Region

    ''' <summary>
    ''' Returns an empty string when the plan may run, otherwise the first problem found, which
    ''' Execute shows as a message.
    ''' </summary>
    Private Function ValidatePlan() As String
        ' Nothing is to be done only when all five conditions hold at once. With the cost center
        ' and store existing and no new books, included roles or named users, the plan is
        ' rejected; a single missing store is enough to let it run.
        If Not _plan.Books.Any(Function(b) b.Include AndAlso Not b.Exists) AndAlso
           Not _plan.Groups.Any(Function(g) g.Include) AndAlso
           Not _plan.Users.Any(Function(u) Not String.IsNullOrWhiteSpace(u.UserName)) AndAlso
           _plan.CostCenterID > 0 AndAlso _plan.StoreID > 0 Then
            Return "الفرع مهيأ: لا شيء جديد لإنشائه."
        End If

        For Each book As SilaBranchSetupService.BookPlan In _plan.Books _
                .Where(Function(b) b.Include AndAlso Not b.Exists)
            If String.IsNullOrWhiteSpace(book.Name) Then
                Return "اكتب اسمًا لدفتر «" & book.TypeName & "»."
            End If
            ' Any non-empty text from ValidatePrefix is a problem and is reported with the book
            ' name.
            Dim prefixProblem As String = VelratoDocumentNumbering.ValidatePrefix(book.Prefix)
            If prefixProblem <> "" Then Return book.Name & ": " & prefixProblem
        Next

        ' Names are trimmed and compared ignoring case, so "Sales" and "sales " count as a
        ' duplicate. Only new included books are compared with each other.
        Dim bookNames = _plan.Books.Where(Function(b) b.Include AndAlso Not b.Exists) _
            .Select(Function(b) b.Name.Trim()).ToList()
        If bookNames.Distinct(StringComparer.OrdinalIgnoreCase).Count <> bookNames.Count Then
            Return "اسمان متطابقان لدفترين؛ غيّر أحدهما."
        End If
        ' Blank prefixes are left out of the duplicate check, so several new books may have no
        ' prefix while two books with "INV" are rejected.
        Dim bookPrefixes = _plan.Books.Where(Function(b) b.Include AndAlso
                                                         Not b.Exists AndAlso b.Prefix.Trim() <> "") _
            .Select(Function(b) b.Prefix.Trim()).ToList()
        If bookPrefixes.Distinct(StringComparer.OrdinalIgnoreCase).Count <> bookPrefixes.Count Then
            Return "بادئتان متطابقتان لدفترين؛ غيّر إحداهما."
        End If

        ' Each named user must have both a password and a role; the first user missing one stops
        ' the check.
        For Each user As SilaBranchSetupService.UserPlan In _plan.Users _
                .Where(Function(u) Not String.IsNullOrWhiteSpace(u.UserName))
            If String.IsNullOrWhiteSpace(user.Password) Then _
                Return "اكتب كلمة مرور للمستخدم «" & user.UserName.Trim() & "»."
            If String.IsNullOrWhiteSpace(user.RoleName) Then _
                Return "اختر دورًا للمستخدم «" & user.UserName.Trim() & "»."
        Next

        Return ""
    End Function

    Private Sub ViewBooks_CustomColumnDisplayText(ByVal sender As Object,
                                                  ByVal e As CustomColumnDisplayTextEventArgs) _
        Handles ViewBooks.CustomColumnDisplayText

        ' Wraps the prefix in Unicode left-to-right marks so that it keeps its character order
        ' inside the right-to-left grid. Only the displayed text changes, not the stored prefix.
        If e.Column Is colBookPrefix AndAlso Not String.IsNullOrEmpty(e.DisplayText) Then
            e.DisplayText = ChrW(&H200E) & e.DisplayText & ChrW(&H200E)
        End If
        ' The list-source index works as an index into _plan.Books because that list is the grid's
        ' data source; the bounds check covers rows outside it.
        If e.Column Is colBookCategories AndAlso Me._plan IsNot Nothing AndAlso
           e.ListSourceRowIndex >= 0 AndAlso e.ListSourceRowIndex < Me._plan.Books.Count Then
            Dim book As SilaBranchSetupService.BookPlan = Me._plan.Books(e.ListSourceRowIndex)
            If Not book.AllowsCategories Then
                e.DisplayText = "لا ينطبق"
            ElseIf String.IsNullOrWhiteSpace(book.CategoryIds) Then
                e.DisplayText = "كل الأصناف"
            End If
        End If
    End Sub

    Private Sub BtnNext_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles BtnNext.Click
        ' Next and Back are clamped by ShowStep, and the page change itself triggers the commit
        ' and refresh work in Steps_SelectedPageChanged.
        ShowStep(Steps.SelectedTabPageIndex + 1)
    End Sub

    Private Sub BtnBack_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles BtnBack.Click
        ShowStep(Steps.SelectedTabPageIndex - 1)
    End Sub

    Private Sub BtnExecute_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles BtnExecute.Click

        ' Pending cell edits are committed, and the text boxes are copied into the plan, before
        ' validation reads it and the service receives it.
        ViewBooks.CloseEditor()
        ViewGroups.CloseEditor()
        ViewUsers.CloseEditor()
        _plan.CostCenterName = CostCenterName.Text.Trim()
        _plan.StoreName = StoreName.Text.Trim()

        Dim problem As String = ValidatePlan()
        If problem <> "" Then
            XtraMessageBox.Show(Me, problem, "تهيئة الفرع",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        If XtraMessageBox.Show(Me, "تنفيذ تهيئة الفرع «" & _plan.BranchName & "» الآن؟", "تهيئة الفرع",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then _
            Return

        ' The button is disabled for the length of the run so that a second click cannot start a
        ' second setup; it is enabled again only on failure.
        BtnExecute.Enabled = False
        UseWaitCursor = True
        Try
            ' كل الإنشاء داخل الخدمة؛ أي خطأ يلغي كل شيء.
            Dim result As SilaBranchSetupService.SetupResult =
                SilaBranchSetupService.Execute(ConnectionString(), _plan,
                                               CLng(OBJ.ToDec(User, Nothing)))
            ' Set straight after the service returns, so the history entry, result summary and
            ' button states that follow all describe a completed setup.
            _done = True

            ' Records the counts of created books, roles and users from the service result in the
            ' user history.
            SetUserHistory(0, 0, "تهيئة فرع",
                           "تهيئة الفرع [ " & _plan.BranchID & " - " & _plan.BranchName & " ]: " &
                           result.BooksCreated.Count & " دفتر، " & result.GroupsCreated.Count &
                           " دور، " & result.UsersCreated.Count & " مستخدم، عند الساعة: " & Now)

            Dim text As New StringBuilder()
            text.AppendLine("تمت تهيئة الفرع «" & _plan.BranchName & "».")
            text.AppendLine()
            text.AppendLine("مركز التكلفة: " & If(result.CostCenterCreated, "أُنشئ", "موجود"))
            text.AppendLine("المخزن: " & If(result.StoreCreated, "أُنشئ", "موجود"))
            text.AppendLine("الدفاتر: " & result.BooksCreated.Count.ToString(CultureInfo.InvariantCulture))
            For Each entry As String In result.BooksCreated
                text.AppendLine("  ✓ " & entry)
            Next
            text.AppendLine("الأدوار: " & result.GroupsCreated.Count.ToString(CultureInfo.InvariantCulture))
            For Each entry As String In result.GroupsCreated
                text.AppendLine("  ✓ " & entry)
            Next
            text.AppendLine("المستخدمون: " & result.UsersCreated.Count.ToString(CultureInfo.InvariantCulture))
            For Each entry As String In result.UsersCreated
                text.AppendLine("  ✓ " & entry)
            Next
            ' Problems the service reports alongside a successful result are listed as notes
            ' rather than treated as failure.
            If result.Problems.Count > 0 Then
                text.AppendLine()
                text.AppendLine("ملاحظات:")
                For Each problemText As String In result.Problems
                    text.AppendLine("  • " & problemText)
                Next
            End If

            ' Runs only after a successful setup and passes False, so when there are no shared
            ' books it adds nothing and shows no message. That function catches its own errors and
            ' returns an empty string.
            Dim mainBranchSummary As String =
                ArrangeMainBranchBooks(Me, ConnectionString(), False)
            If mainBranchSummary <> "" Then
                text.AppendLine()
                text.Append(mainBranchSummary)
            End If

            SummaryMemo.Text = text.ToString()
            ' Redraws the users grid after execution so that it shows the current state of the
            ' plan's user rows.
            GridUsers.RefreshDataSource()
            SyncButtons()
        Catch ex As InvalidOperationException
            XtraMessageBox.Show(Me, ex.Message, "تهيئة الفرع", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            BtnExecute.Enabled = True
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذرت تهيئة الفرع ولم يُنشأ منه شيء. تحقق من البيانات ثم أعد المحاولة.",
                                                        ex, "FrmBranchSetupWizard.BtnExecute_Click", Me, ex.Message,
                                                        MessageBoxIcon.Exclamation, "")
            BtnExecute.Enabled = True
        Finally
            UseWaitCursor = False
        End Try
    End Sub

    ' حوار اختيار بأزرار بنصوص عربية. زر الإلغاء يُضاف حين يُمرَّر <paramref name="cancelText"/>
    ' ويُرد جوابه كما هو؛ وبلا زر إلغاء يُرد أي جواب غير «نعم» على أنه «لا».
    Friend Shared Function AskChoice(ByVal owner As IWin32Window, ByVal caption As String,
                                     ByVal text As String, ByVal yesText As String,
                                     ByVal noText As String, _
                                     Optional ByVal cancelText As String = Nothing) _
        As DialogResult

        ' The arguments start empty and are filled in below; the first button, Yes, is the
        ' default.
        Dim args As New XtraMessageBoxArgs(Nothing, Nothing, Nothing, Nothing, Nothing,
                                           Nothing, 0, DevExpress.Utils.DefaultBoolean.Default,
                                           DevExpress.XtraEditors.MessageBeepSound.Default)
        args.Owner = owner
        args.Caption = caption
        args.Text = text
        args.AllowHtmlText = DevExpress.Utils.DefaultBoolean.False
        args.Icon = SystemIcons.Question
        args.DefaultButtonIndex = 0
        args.Buttons = If(cancelText Is Nothing,
                          New DialogResult() {DialogResult.Yes, DialogResult.No},
                          New DialogResult() _
                            {DialogResult.Yes, DialogResult.No, DialogResult.Cancel})
        ' Button captions and right-to-left layout can only be set once the box exists, so they
        ' are applied in the Showing event.
        AddHandler args.Showing, Sub(sender As Object, e As XtraMessageShowingArgs)
                                     e.MessageBoxForm.RightToLeft = System.Windows.Forms.RightToLeft.Yes
                                     e.Buttons(DialogResult.Yes).Text = yesText
                                     e.Buttons(DialogResult.No).Text = noText
                                     If cancelText IsNot Nothing Then _
                                         e.Buttons(DialogResult.Cancel).Text = cancelText
                                 End Sub
        Dim answer As DialogResult = XtraMessageBox.Show(args)
        ' With a cancel caption, the raw answer is returned. Without one, any answer except Yes,
        ' such as closing the box, becomes No.
        Return If(cancelText IsNot Nothing OrElse answer = DialogResult.Yes,
                  answer, DialogResult.No)
    End Function

    ' ينقل دفاتر الشركة المشتركة إلى الفرع الرئيسي بعد أن صار لكل فرع دفاتره، مع إضافة
    ' اسم الفرع إلى أسمائها أو بأسمائها الحالية، أو يتركها مشتركة؛ ويرجع ملخص ما تم.
    Friend Shared Function ArrangeMainBranchBooks(ByVal owner As Form, ByVal cs As String,
                                                   ByVal askWhenNothing As Boolean) As String
        ' branchId and branchName start at 0 and empty and are passed to PlanMainBranchBooks.
        ' Whatever they hold afterwards names the target branch in the question, the assignment
        ' and the history entry.
        Try
            Dim branchId As Long
            Dim branchName As String = ""
            Dim plans As List(Of SilaBookService.MainBookPlan) =
                SilaBookService.PlanMainBranchBooks(cs, branchId, branchName)
            ' An empty plan returns an empty summary; a message is shown only when the caller asks
            ' for one through askWhenNothing.
            If plans.Count = 0 Then
                If askWhenNothing Then
                    XtraMessageBox.Show(owner,
                        "لا توجد دفاتر مشتركة تحتاج ترتيبًا: كل دفتر له فرع، أو أن فروعًا" &
                        " مهيأة ما زالت تحتاج دفترًا من نوعه.",
                        "ترتيب دفاتر الفروع", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Return ""
            End If

            Dim question As New StringBuilder()
            question.AppendLine("صار لكل فرع دفاتره، فتصير دفاتر الشركة الأصلية (" &
                                plans.Count.ToString(CultureInfo.InvariantCulture) &
                                ") دفاتر «" & branchName & "».")
            question.AppendLine()
            question.AppendLine("هل تضيف اسم الفرع إلى أسمائها؟")
            ' Lists at most ten books, adding an arrow only where the new name differs, then an
            ' ellipsis. E.g. fourteen plans give ten lines and "…" while the heading still says
            ' 14.
            For Each plan As SilaBookService.MainBookPlan In plans.Take(10)
                question.AppendLine("• " & plan.Name &
                                    If(plan.NewName <> plan.Name, "  ←  " & plan.NewName, ""))
            Next
            If plans.Count > 10 Then question.AppendLine("…")
            Dim answer As DialogResult = AskChoice(owner, "دفاتر الفرع الرئيسي",
                question.ToString(), "مع اسم الفرع", "بأسمائها الحالية", "تبقى مشتركة")
            ' Cancel changes nothing and returns only a note; Yes renames the books with the
            ' branch name and No keeps their names, and both assign every planned sheet.
            If answer = DialogResult.Cancel Then _
                Return "الدفاتر الأصلية: بقيت مشتركة لكل الفروع (يمكن ترتيبها" &
                       " لاحقًا من «ترتيب دفاتر الفروع»)." & Environment.NewLine

            Dim renamed As New List(Of String)
            ' The service fills renamed with one entry per rename, and those entries are listed
            ' under the count of assigned books.
            Dim assigned As Integer = SilaBookService.AssignBooksToBranch(cs,
                plans.Select(Function(plan) plan.SheetID), branchId,
                answer = DialogResult.Yes, CLng(OBJ.ToDec(User, Nothing)), renamed)
            SetUserHistory(0, 0, "ترتيب دفاتر الفروع",
                           "نقل " & assigned & " دفتر مشترك إلى «" & branchName & "»" &
                           If(answer = DialogResult.Yes, " مع إضافة اسم الفرع", "") &
                           " عند الساعة: " & Now)
            Dim text As New StringBuilder()
            text.AppendLine("الدفاتر الأصلية: صارت " &
                            assigned.ToString(CultureInfo.InvariantCulture) &
                            " دفاتر لـ«" & branchName & "».")
            For Each entry As String In renamed
                text.AppendLine("  • " & entry)
            Next
            Return text.ToString()
        Catch ex As InvalidOperationException
            XtraMessageBox.Show(owner, ex.Message, "ترتيب دفاتر الفروع",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return ""
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر ترتيب دفاتر الفروع ولم يتغير شيء. أعد المحاولة.", ex,
                "FrmBranchSetupWizard.ArrangeMainBranchBooks", owner, ex.Message,
                MessageBoxIcon.Exclamation, "")
            Return ""
        End Try
    End Function

    Private Sub BtnOpenBranch_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles BtnOpenBranch.Click
        ' Closing through this button returns OK, whereas Esc after a completed setup returns Yes.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Before execution Esc closes without setting a result. After execution it returns Yes, so
    ''' callers can tell that the setup ran.
    ''' </summary>
    Private Sub CloseFromEsc()
        If _done Then
            DialogResult = DialogResult.Yes
        End If
        Close()
    End Sub

    Private Sub FrmBranchSetupWizard_KeyDown(ByVal sender As Object,
                                             ByVal e As KeyEventArgs) _
        Handles MyBase.KeyDown
        ' Esc closes only without modifier keys and only when VelratoEscClose.ShouldClose agrees.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso
           VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            CloseFromEsc()
        End If
    End Sub

End Class
