' Runs the book form's user actions: moving selected books to a branch or making them shared,
' picking a branch, document type or account through search dialogs, and loading one book by its
' ID. Loading starts when SheetID holds an ID and SheetID_KeyDown is called with Nothing; the grid
' double-click and the document-type picker both use this path. Account editors come in pairs tied
' by Tag: a name editor with Tag X writes its ID to the control named "TreeID_" & X, and an ID
' editor looks up "TreeName_" & X. FillAccountNameFields resolves many such pairs with one query
' per group.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.Utils
Imports ZaldaTor.Core


Partial Public Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' Collects the selected book rows, asks where to move them, calls
    ''' SilaBookService.AssignBooksToBranch, logs the action, refills the grid and reports the
    ''' count. It reports any names that were changed. No database write happens until every prompt
    ''' has been answered.
    ''' </summary>
    Private Sub BtnMoveBooks_Click(sender As Object, e As EventArgs) Handles BtnMoveBooks.Click
        ' ''' زر «نقل الدفاتر» — يعمل على دفاتر محدّدة في شبكة البحث فقط، وعند النجاح يحدّث الشبكة ويعرض تأكيدًا.
        Dim selectedSheetIds As New List(Of Long)
        Dim selectedSheetNames As New List(Of String)

        ' ''' اجمع كل الصفوف المحدّدة (بدعم Ctrl/Shift).
        For Each rowHandle As Integer In GridView1.GetSelectedRows()
            ' Negative row handles are XtraGrid group rows. They have no DataRow, so they are
            ' skipped rather than counted.
            If rowHandle < 0 Then
                Continue For
            End If

            Dim currentRow As DataRow = GridView1.GetDataRow(rowHandle)
            If currentRow IsNot Nothing Then
                ' IDs and names are added in the same order, so selectedSheetNames(0) belongs to
                ' the first selected book, and the rename example later uses it.
                selectedSheetIds.Add(CLng(OBJ.ToDec(currentRow("SheetID"), Nothing)))
                selectedSheetNames.Add(Convert.ToString(currentRow("SheetName")).Trim())
            End If
        Next

        ' This is reached when nothing is selected or only group rows are selected. The user gets
        ' instructions and nothing is changed.
        If selectedSheetIds.Count = 0 Then
            XtraMessageBox.Show(
                "حدّد الدفاتر في القائمة أولًا (Ctrl أو Shift مع النقر)، ثم اضغط «نقل الدفاتر».",
                "نقل الدفاتر",
                MessageBoxButtons.OK,
                MessageBoxIcon.Asterisk)
            Return
        End If

        ' ''' عرض ملخّص للدفاتر المحدّدة (أول 10 أسماء).
        Dim sheetsSummary As String = String.Join(
            Environment.NewLine,
            selectedSheetNames.Take(10).Select(Function(sheetName) "• " & sheetName)) &
            If(selectedSheetNames.Count > 10, Environment.NewLine & "…", "")

        ' ''' نافذة اختيار: إلى أين تنقل الدفاتر؟
        Dim dlg As DialogResult = FrmBranchSetupWizard.AskChoice(Me,
            "نقل الدفاتر",
            "نقل " & CStr(selectedSheetIds.Count) & " دفترًا:" & Environment.NewLine &
            sheetsSummary & Environment.NewLine & Environment.NewLine &
            "إلى أين تنقلها؟",
            "إلى فرع تختاره",
            "مشتركة لكل الفروع",
            "إلغاء")

        ' The prompt shows the full count but at most ten names. For example, 12 selections give
        ' ten bullet lines plus a final "…" line. Cancel leaves before any write.
        If dlg = DialogResult.Cancel Then
            Return
        End If

        ' ''' تحديد الفرع الهدف .
        Dim targetBranchId As Long = 0L
        ' Any result other than Cancel or Yes keeps targetBranchId at 0. The history text and the
        ' result message treat 0 as shared across all branches.
        Dim targetBranchName As String = ""
        ' The rename question is asked only on the branch path, so a move to shared never renames.
        Dim shouldRenameWithBranchName As Boolean = False
        ' Yes means the user wants to pick a specific branch. The flag set after the picker
        ' decides whether the branch name is added to each book name.
        If dlg = DialogResult.Yes Then
            ' إلى فرع تختاره: نعرض قائمة الفروع ونطلب تأكيدًا على اختيار احدها.
            Using branchForm As New FrmBranch()
                branchForm.FormBorderStyle = FormBorderStyle.FixedToolWindow
                branchForm.ShowDialog(Me)

                ' ReturnedNo 0 means the branch picker closed without a choice. The whole move is
                ' abandoned; it does not fall back to shared.
                If branchForm.ReturnedNo = 0 Then
                    Return
                End If

                targetBranchId = CLng(OBJ.ToDec(branchForm.ReturnedNo, Nothing))
                targetBranchName = Convert.ToString(branchForm.ReturnedName).Trim()
            End Using
            ''' اسأل عن إضافة اسم الفرع إلى كل اسم دفتر.
            shouldRenameWithBranchName = FrmBranchSetupWizard.AskChoice(Me,
                "نقل الدفاتر",
                "هل تضيف اسم الفرع إلى أسمائها؟ مثل «" & SilaBookService.NameWithBranch(selectedSheetNames(0), targetBranchName) & "»",
                "أضف اسم الفرع",
                "أبقِ الأسماء",
                Nothing) = DialogResult.Yes

        End If

        ' An InvalidOperationException shows its own message as a plain warning. Any other
        ' exception goes to the error-details dialog, which tells the user nothing was changed.
        Try
            Dim renamedBookNames As New List(Of String)
            ' The service gets the ID list, the target (0 for shared), the rename flag and the
            ' current user as a number. It returns how many books moved and fills renamedBookNames
            ' with the names it changed.
            Dim movedBooksCount As Integer = SilaBookService.AssignBooksToBranch(OBJ.SQLconn.ConnectionString, selectedSheetIds, targetBranchId, shouldRenameWithBranchName, CLng(OBJ.ToDec(User, Nothing)), renamedBookNames)

            ' Record this action in user history.
            SetUserHistory(0, 0, "نقل الدفاتر", "نقل " & CStr(movedBooksCount) & " دفترًا إلى " & If(targetBranchId > 0L, "فرع [ " & CStr(targetBranchId) & " - " & targetBranchName & " ]", "«مشترك لكل الفروع»") & " عند الساعة: " & CStr(Now) & " ")

            ' ''' إعادة تعبئة القائمة بعد تعديل فعلي في قاعدة البيانات.
            FillGrid("")

            ' For example, 3 books moved to branch "North" give "نُقل 3 دفترًا إلى «North»." A
            ' target of 0 gives the shared wording instead.
            Dim actionResultMessage As String = "نُقل " & CStr(movedBooksCount) & " دفترًا " & If(targetBranchId > 0L, "إلى «" & targetBranchName & "».", "فصارت مشتركة لكل الفروع.")
            ' Renamed names are appended one bullet per line. The icon then switches from
            ' Information to Warning so the user sees that names changed.
            If renamedBookNames.Count > 0 Then
                actionResultMessage &= Environment.NewLine & Environment.NewLine &
                    String.Join(Environment.NewLine, renamedBookNames.Select(Function(oldName) "• " & oldName))
            End If

            XtraMessageBox.Show(Me,
                actionResultMessage,
                "نقل الدفاتر",
                MessageBoxButtons.OK,
                If(renamedBookNames.Count > 0, MessageBoxIcon.Warning, MessageBoxIcon.Information))
        Catch invalidOpEx As InvalidOperationException
            XtraMessageBox.Show(Me, invalidOpEx.Message, "نقل الدفاتر", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر نقل الدفاتر ولم يتغير شيء. أعد المحاولة.",
                ex,
                "FrmSheet.BtnMoveBooks_Click",
                Me,
                ex.Message,
                MessageBoxIcon.Warning,
                "")
        End Try
    End Sub


    ''' <summary>
    ''' The delete button clears both the branch ID and the name. It also marks the click so that
    ''' BranchName_Click, which fires next, does not reopen the picker. Otherwise FrmBranch is
    ''' shown, and its result fills both fields unless ReturnedNo is 0.
    ''' </summary>
    Private Sub BranchName_ButtonClick(ByVal sender As Object, e As ButtonPressedEventArgs) Handles BranchName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            BranchID.Text = ""
            BranchName.Text = ""
            Exit Sub
        End If
        Using frm As New FrmBranch
            frm.FormBorderStyle = FormBorderStyle.FixedToolWindow
            frm.ShowDialog(Me)
            If frm.ReturnedNo = 0 Then Exit Sub
            BranchID.Text = frm.ReturnedNo
            BranchName.Text = frm.ReturnedName
        End Using
    End Sub

    ''' <summary>
    ''' Enter on an empty field, Up or Down opens the branch picker. Backspace or Delete clears both
    ''' the ID and the name at once, so the ID never refers to a branch whose name was erased.
    ''' </summary>
    Private Sub BranchName_KeyDown(sender As Object, e As KeyEventArgs) Handles BranchName.KeyDown
        If ((e.KeyCode = Keys.Enter) And (BranchName.Text.Trim = "")) Or
            e.KeyCode = Keys.Up Or
            e.KeyCode = Keys.Down Then
            BranchName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            BranchID.Text = ""
            BranchName.Text = ""
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' When the delete button has just been handled, this click is dropped. Without this check,
    ''' clearing the branch would immediately reopen the picker.
    ''' </summary>
    Private Sub BranchName_Click(sender As Object, e As EventArgs) Handles BranchName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        BranchName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' SheetID_KeyDown loads only on Enter, or when e is Nothing: other handlers call it with
    ''' Nothing to load the book whose ID is in SheetID. The ID goes through CLng before being
    ''' joined into the query, so the WHERE clause only ever receives a whole number.
    ''' </summary>
    Private Sub SheetID_KeyDown(sender As Object, e As KeyEventArgs) Handles SheetID.KeyDown
        If e IsNot Nothing AndAlso e.KeyCode <> Keys.Enter Then Exit Sub
        ' All columns of the book come with it, together with display names from correlated
        ' subqueries for the document type, store, currencies, cost centres and the Mandob
        ' account. The BranchNameSelectSql fragment sits just before FROM.
        Dim SqlText As String = "SELECT (SELECT DocumentTypeName FROM TblDocumentType WHERE DocumentType=a.DocumentType) AS DocumentTypeName, " &
            "(SELECT DocumentSing FROM TblDocumentType WHERE DocumentType=a.DocumentType) AS DocumentSing, " &
            "StopFatoraCostSale, " &
            "*, " &
            "(SELECT StoreNAme FROM TblStore WHERE StoreID=a.FatoraStoreID) AS FatoraStoreName, " &
            "(SELECT CurrName FROM TblCurrency WHERE CurrID=a.FatoraCurrID) AS FatoraCurrName, " &
            "(SELECT CurrName FROM TblCurrency WHERE CurrID=a.EsalCurrID) AS EsalCurrName, " &
            "(SELECT CurrName FROM TblCurrency WHERE CurrID=a.QaidCurrID) AS QaidCurrName, " &
            "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.FatoraTreeCostID) AS FatoraTreeCostName, " &
            "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.EsalTreeCostID_ma) AS EsalTreeCostName_ma, " &
            "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.EsalTreeCostID_da) AS EsalTreeCostName_da, " &
            "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.QaidTreeCostID) AS QaidTreeCostName, " &
            "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.FatoraTreeID_Mandob) AS FatoraTreeName_Mandob " &
            BranchNameSelectSql(False) &
            "FROM TblSheet a " &
            "WHERE SheetID=" & CLng(OBJ.ToDec(SheetID.Text, Nothing))

        ' The record counts as loaded only when GetDataRowByQuery returns an empty error string.
        Dim RecordLoaded As Boolean
        ' The load runs inside a SaveStatus.BeginLoading scope, and that scope ends at End Using.
        ' Only ReportLoaded, at the end, marks a finished load.
        Using SaveStatus.BeginLoading()
            ERR = OBJ.GetDataRowByQuery(SqlText, Me)
            RecordLoaded = ERR = ""
        End Using
        ' A failed load shows the error, but the refresh steps below still run on whatever the
        ' controls now hold.
        If ERR <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSheet.SheetID_KeyDown", Me, MessageBoxIcon.Error)

        ' These steps rebuild the parts that depend on the loaded values: account names, voucher
        ' editors, the tab pages for the document type and the order workflow. They must run after
        ' the row has been read into the controls.
        FillSheetAccountNames()
        SyncVoucherAccountEditors()
        ApplyDocumentTypePages()
        LoadSheetOrderWorkflow()
        ' _loadedNextNumber stores the NextNumber that was loaded, or -1 after a failed load.
        ' RefreshNumberPreview runs right after it.
        _loadedNextNumber = If(RecordLoaded, CLng(OBJ.ToDec(NextNumber.Text, Nothing)), -1)
        RefreshNumberPreview()
        ' The view is written to user history even when the load failed.
        SetUserHistory(0, 0, "عرض بيانات دفتر", "عرض بيانات الدفتر: [ " & OBJ.ToDec(SheetID.Text, Nothing) & " - " & SheetName.Text.Trim & " ] " & " عند الساعة: " & CStr(Now) & " ")
        FillGridItemGroup()
        If RecordLoaded Then SaveStatus.ReportLoaded()
    End Sub


    ''' <summary>
    ''' A double-click loads the focused book only when the pointer is on a row or a row cell.
    ''' Clicks on headers or on empty grid space are ignored.
    ''' </summary>
    Private Sub GridView1_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles GridView1.DoubleClick

        Dim ea As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
        ' CalcHitInfo turns the mouse position into a grid hit, which tells a data row apart from
        ' other parts of the grid.
        Dim hi As GridHitInfo = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView).CalcHitInfo(ea.Location)

        If hi.InRow OrElse hi.InRowCell Then
            ' A SheetID display text that is 0 or not a number is skipped, so an empty or invalid
            ' row loads nothing.
            If OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colSheetID), Nothing) <> 0 Then
                Dim v As Object
                v = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colSheetID), Nothing)
                ' The form is cleared before the ID is set, so fields from the previous book
                ' cannot survive into the new one. Then the load runs with e = Nothing.
                OBJ.ClearControls(Me, "CLEAR")
                SheetID.Text = v
                SheetID_KeyDown(Nothing, Nothing)
            End If
        End If
    End Sub


    ''' <summary>
    ''' The delete button goes through DocumentTypeName_KeyDown with a made-up Delete key, so the
    ''' read-only and grid-row guards there apply to it too.
    ''' </summary>
    Private Sub DocumentTypeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles DocumentTypeName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            DocumentTypeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' A read-only document type cannot be changed through the picker.
        If DocumentTypeName.ReadOnly Then Exit Sub

        Using frm As New FrmSearch
        ' The search lists document types in their display order, without the types hidden by the
        ' order-workflow settings. The type number fills both the i and no columns.
        Dim SqlText As String = "SELECT DocumentType AS i, DocumentType AS no, " &
                                "DocumentTypeName AS name " &
                                "FROM TblDocumentType " &
                                VelratoOrderWorkflowSettings.HiddenDocumentTypeFilter("DocumentType", "WHERE") &
                                "ORDER BY " & SilaDocumentTypeNames.DisplayOrderSql("DocumentType") & "; "
        frm.Query = SqlText
        frm.GridView1.Columns.ColumnByName("colName").Caption = "نوع الدفتر"
        frm.Height = 430
        frm.ShowDialog()
        ' ReturnedNo 0 means the search closed without a choice, and the form is left unchanged.
        If frm.ReturnedNo = 0 Then Exit Sub

        DocumentType.Tag = "*"
        DocumentTypeName.Tag = "*"

        ' Picking a type resets the whole form: controls, both grids, and FatoraSarType back to
        ' its first entry. Only then are the new type values written.
        OBJ.ClearControls(Me, "CLEAR")
        GridControl1.DataSource = Nothing
        GridControl2.DataSource = Nothing
        FatoraSarType.SelectedIndex = 0
        DocumentTypeName.Select()

        DocumentType.Text = frm.ReturnedNo
        DocumentTypeName.Text = frm.ReturnedName
        ' FillGrid refills the book list for the new type before GetTreeStatic runs.
        FillGrid("")

        GetTreeStatic()

        ' The first book of the new type is loaded automatically. For example, if row 0 has
        ' SheetID 7, the form is cleared and book 7 is loaded. An empty grid or an ID of 0 stops
        ' here.
        If GridView1.RowCount <= 0 Then Exit Sub
        If OBJ.ToDec(GridView1.GetRowCellDisplayText(0, colSheetID), Nothing) = 0 Then Exit Sub
        Dim v As Object
        v = OBJ.ToDec(GridView1.GetRowCellDisplayText(0, colSheetID), Nothing)
        OBJ.ClearControls(Me, "CLEAR")
        SheetID.Text = v
        SheetID_KeyDown(Nothing, Nothing)
        End Using
    End Sub
    ''' <summary>
    ''' Enter on an empty field, Up or Down opens the type picker, the same pattern used for the
    ''' branch field.
    ''' </summary>
    Private Sub DocumentTypeName_KeyDown(sender As Object, e As KeyEventArgs) Handles DocumentTypeName.KeyDown
        If ((e.KeyCode = Keys.Enter) And (DocumentTypeName.Text.Trim = "")) Or
            e.KeyCode = Keys.Up Or
            e.KeyCode = Keys.Down Then
            DocumentTypeName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
            ' Clearing is refused when the field is read-only, when the grid still lists books, or
            ' when the editor is in Standard (typing) style. In that style Backspace only edits
            ' the text.
            If DocumentTypeName.ReadOnly OrElse GridView1.RowCount > 0 OrElse DocumentTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            DocumentType.Text = ""
            DocumentTypeName.Text = ""
            ' After clearing, FillGrid refills the list with no type selected.
            FillGrid("")
        End If
    End Sub
    ''' <summary>
    ''' A click opens the type search unless a delete-button click was just handled or the editor is
    ''' in Standard style.
    ''' </summary>
    Private Sub DocumentTypeName_Click(sender As Object, e As EventArgs) Handles DocumentTypeName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If DocumentTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        DocumentTypeName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Each wheel step moves focus by exactly one row, up for a positive Delta and down otherwise,
    ''' stopping at the first and last rows. Setting Handled stops the grid's own scrolling, so only
    ''' focus moves.
    ''' </summary>
    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim idx = GridView1.FocusedRowHandle
            If e.Delta > 0 Then
                If idx > 0 Then GridView1.FocusedRowHandle = idx - 1
            Else
                If idx < GridView1.RowCount - 1 Then GridView1.FocusedRowHandle = idx + 1
            End If

            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub

    ''' <summary>
    ''' One handler serves every account name editor. If a combo's Tag holds Customer, for example,
    ''' the ID goes to TreeID_Customer.
    ''' </summary>
    Private Sub TreeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeName_AlKhasmAlMasmoh.ButtonClick, TreeName_AlKhasmAlMoktasab.ButtonClick, TreeName_AjezFaiedStore.ButtonClick,
                                                                                           TreeName_Customer.ButtonClick, TreeName_CostSale.ButtonClick, TreeName_Customer2.ButtonClick, TreeName_AlKhasmAlMoktasab1.ButtonClick,
                                                                                           TreeName_Supplier.ButtonClick, TreeName_Supplier2.ButtonClick,
                                                                                           TreeName_MardodShra.ButtonClick, TreeName_TotalShra.ButtonClick, TreeName_MardodPay.ButtonClick, TreeName_TotalPay.ButtonClick, TreeName_DriverNisba.ButtonClick,
                                                                                           TreeName_FatoraTree.ButtonClick, TreeName_FatoraTree2.ButtonClick, TreeName_FatoraTreeMasrof.ButtonClick, TreeName_NaqabaNisba.ButtonClick, TreeName_BaladyNisba.ButtonClick, TreeName_MandobMasrof.ButtonClick

        ' The delete button reuses TreeName_KeyDown with a made-up Delete key, so it clears only
        ' under the same style rule.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim cmb As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        Dim temp As DevExpress.XtraEditors.TextEdit = Nothing
        Dim CC() As System.Windows.Forms.Control = Nothing
        ' Controls.Find with True searches nested containers too, and only the first match is
        ' used.
        CC = Me.Controls.Find("TreeID_" & cmb.Tag, True)
        If CC.Length > 0 AndAlso TypeOf CC(0) Is DevExpress.XtraEditors.TextEdit Then temp = CC(0)
        ' A combo with no matching TextEdit ID editor does nothing.
        If IsNothing(temp) Then Exit Sub

        Using frm As New FrmSearchTree
        frm.SQLQuery = "SELECT *, " &
            "ISNULL( (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeParentID), TreeName) AS TreeParentName " &
            "FROM TblTree a " &
            "WHERE TreeID=TreeID "

        frm.ChildOnly = False
        ' When ProgDr("TreeType") is 1, the search grid is grouped by tree type.
        If ProgDr("TreeType") = 1 Then
            frm.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        frm.ShowDialog()
        ' TreeID 0 means the search closed without a choice.
        If frm.TreeID = 0 Then Exit Sub

        ' The ID is written before the name. Writing the ID fires TreeID_TextChanged, which may
        ' look the name up when DoEvent is True. The explicit name assignment then sets the final
        ' text.
        temp.Text = frm.TreeID
        cmb.Text = frm.TreeName
        End Using
    End Sub
    ''' <summary>
    ''' This handler needs the paired ID editor. Backspace or Delete clears the name and the ID
    ''' together, but only when the combo is not in Standard style, where those keys simply edit the
    ''' text.
    ''' </summary>
    Private Sub TreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName_AlKhasmAlMasmoh.KeyDown, TreeName_AlKhasmAlMoktasab.KeyDown,
                                                                               TreeName_Customer.KeyDown, TreeName_CostSale.KeyDown, TreeName_Customer2.KeyDown, TreeName_AlKhasmAlMoktasab1.KeyDown,
                                                                               TreeName_Supplier.KeyDown, TreeName_Supplier2.KeyDown, TreeName_AjezFaiedStore.KeyDown,
                                                                               TreeName_MardodShra.KeyDown, TreeName_TotalShra.KeyDown, TreeName_MardodPay.KeyDown, TreeName_TotalPay.KeyDown, TreeName_DriverNisba.KeyDown,
                                                                               TreeName_FatoraTree.KeyDown, TreeName_FatoraTree2.KeyDown, TreeName_FatoraTreeMasrof.KeyDown, TreeName_NaqabaNisba.KeyDown, TreeName_BaladyNisba.KeyDown, TreeName_MandobMasrof.KeyDown

        Dim cmb As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        Dim temp As DevExpress.XtraEditors.TextEdit = Nothing
        Dim CC() As System.Windows.Forms.Control = Nothing
        CC = Me.Controls.Find("TreeID_" & cmb.Tag, True)
        If CC.Length > 0 AndAlso TypeOf CC(0) Is DevExpress.XtraEditors.TextEdit Then temp = CC(0)
        If IsNothing(temp) Then Exit Sub

        If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso cmb.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            cmb.Text = ""
            temp.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' This handler keeps the name in step with the ID by looking it up through the reverse pairing
    ''' "TreeName_" &amp; Tag. It is skipped while DoEvent is False. An ID that is 0 or not a number
    ''' leaves the name as it was.
    ''' </summary>
    Private Sub TreeID_TextChanged(sender As Object, e As EventArgs) Handles TreeID_AlKhasmAlMasmoh.TextChanged, TreeID_AlKhasmAlMoktasab.TextChanged,
                                                                             TreeID_Customer.TextChanged, TreeID_CostSale.TextChanged, TreeID_Customer2.TextChanged, TreeID_AlKhasmAlMoktasab1.TextChanged,
                                                                             TreeID_Supplier.TextChanged, TreeID_Supplier2.TextChanged, TreeID_AjezFaiedStore.TextChanged,
                                                                             TreeID_MardodShra.TextChanged, TreeID_TotalShra.TextChanged, TreeID_MardodPay.TextChanged, TreeID_TotalPay.TextChanged, TreeID_DriverNisba.TextChanged,
                                                                             TreeID_FatoraTree.TextChanged, TreeID_FatoraTree2.TextChanged, TreeID_FatoraTreeMasrof.TextChanged, TreeID_NaqabaNisba.TextChanged, TreeID_BaladyNisba.TextChanged, TreeID_MandobMasrof.TextChanged

        If DoEvent = False Then Exit Sub
        Dim temp As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        Dim cmb As DevExpress.XtraEditors.TextEdit = Nothing
        Dim CC() As System.Windows.Forms.Control = Nothing
        CC = Me.Controls.Find("TreeName_" & temp.Tag, True)
        If CC.Length > 0 AndAlso TypeOf CC(0) Is DevExpress.XtraEditors.TextEdit Then cmb = CC(0)
        If IsNothing(cmb) Or OBJ.ToDec(temp.Text, Nothing) = 0 Then Exit Sub
        ' This runs one query per change. For many editors at once, FillAccountNameFields batches
        ' the lookups instead.
        cmb.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & CLng(OBJ.ToDec(temp.Text, Nothing)), "TreeName")
    End Sub

    ''' <summary>
    ''' The account editors fall into three groups, each with its own name prefix, so each group
    ''' costs one query whatever its size.
    ''' </summary>
    Private Sub FillSheetAccountNames()
        FillAccountNameFields(
            {TreeID_Customer, TreeID_Supplier,
             TreeID_AlKhasmAlMasmoh, TreeID_AlKhasmAlMoktasab,
             TreeID_MardodShra, TreeID_TotalShra,
             TreeID_MardodPay, TreeID_TotalPay,
             TreeID_MandobMasrof,
             TreeID_CostSale, TreeID_AjezFaiedStore, TreeID_AlKhasmAlMoktasab1,
             TreeID_FatoraTree, TreeID_Customer2, TreeID_Supplier2, TreeID_FatoraTree2, TreeID_NaqabaNisba,
             TreeID_BaladyNisba, TreeID_DriverNisba, TreeID_FatoraTreeMasrof}, "TreeName_")

        FillAccountNameFields(
            {EsalTreeID_ma, EsalTreeID_da,
             EsalTreeID_ma2, EsalTreeID_da2}, "EsalTreeName_")

        FillAccountNameFields(
            {EsalHajezTreeID_ma, EsalHajezTreeID_da,
             EsalHajezTreeID_ma2, EsalHajezTreeID_da2}, "EsalHajezTreeName_")
    End Sub

    ''' <summary>
    ''' The first pass gathers distinct non-zero IDs, and a HashSet makes repeats count once. For
    ''' example, the IDs 12, 12 and 40 give the list "12,40". With no IDs, no query is sent.
    ''' </summary>
    Private Sub FillAccountNameFields(idEdits() As DevExpress.XtraEditors.TextEdit, namePrefix As String)
        Dim ids As New HashSet(Of Decimal)
        For Each idEdit In idEdits
            Dim treeId As Decimal = OBJ.ToDec(idEdit.Text, Nothing)
            If treeId <> 0D Then ids.Add(treeId)
        Next
        If ids.Count = 0 Then Exit Sub

        Dim namesById As New Dictionary(Of Decimal, String)
        Try
            ' Invariant culture keeps the decimal separator as "." whatever the user's locale, so
            ' the IN list stays valid SQL.
            Dim idList As String = String.Join(",", ids.Select(Function(v) v.ToString(Globalization.CultureInfo.InvariantCulture)))
            Dim dt As DataTable = OBJ.GetDataTable("SELECT TreeID,TreeName FROM TblTree WHERE TreeID IN (" & idList & ")")
            If dt IsNot Nothing Then
                If dt.Columns.Contains("TreeID") AndAlso dt.Columns.Contains("TreeName") Then
                    For Each row As DataRow In dt.Rows
                        If Not IsDBNull(row("TreeID")) Then
                            ' A row whose TreeID is null is skipped, and a null TreeName is stored
                            ' as an empty string.
                            namesById(CDec(OBJ.ToDec(row("TreeID"), Nothing))) = If(IsDBNull(row("TreeName")), "", Convert.ToString(row("TreeName")))
                        End If
                    Next
                End If
            End If
        Catch
            ' Any failure leaves every name editor in this group as it was, so no partial update
            ' happens.
            Exit Sub
        End Try

        ' The second pass fills each name editor whose ID is non-zero. Editors with ID 0 keep
        ' their text, and an ID not found in TblTree makes TryGetValue set treeName to Nothing.
        For Each idEdit In idEdits
            Dim treeId As Decimal = OBJ.ToDec(idEdit.Text, Nothing)
            If treeId = 0D Then Continue For
            Dim nameCC() As System.Windows.Forms.Control = Me.Controls.Find(namePrefix & idEdit.Tag, True)
            If nameCC.Length = 0 OrElse Not (TypeOf nameCC(0) Is DevExpress.XtraEditors.TextEdit) Then Continue For
            Dim treeName As String = ""
            namesById.TryGetValue(treeId, treeName)
            DirectCast(nameCC(0), DevExpress.XtraEditors.TextEdit).Text = treeName
        Next
    End Sub

End Class
