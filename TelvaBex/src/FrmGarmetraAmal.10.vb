' Partial form code for work orders stored in TblGarmetraAmal and their cost-account lines in
' TblGarmetraAmalAndTree. It covers toolbar actions on GridView1's focused order, adding, updating
' and removing cost lines shown in GridView2 and edited in GroupAmalCost, choosing accounts
' through FrmSearchTree, and an async branch-balance refresh. Each toolbar action copies the
' focused ID into GarmetraAmalID and calls GarmetraAmalID_KeyDown to load the order before it runs
' its own step, so that load has to come first. IDNumber.Text separates a new cost line (zero)
' from an existing one. Failures are reported through FrmVelratoErrorDetails and do not stop the
' grid refreshes that follow.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraTab

Partial Public Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Typed Object, so it holds a boxed Boolean; GridView2_DoubleClick sets it to True just before
    ''' it clears and refills the cost-line controls.
    ''' </summary>
    Dim SkipEvent As Object

    ''' <summary>
    ''' Opens the invoice linked to the focused work order in a modal FrmFatora, after a permission
    ''' check, loading the order and reading its invoice ID and type.
    ''' </summary>
    Private Sub BarFatoraTemp_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarFatoraTemp.ItemClick
        Try
            'تحقق من الصلاحيـــات
            If Not IsNothing(UserDr) Then
                ' If UserDr is Nothing, the permission check is skipped and the action goes ahead.
                If UserDr("BarFatoraEntaj") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            ' Any value that converts to zero ends the handler before the form is changed.
            Dim SelectedID As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colGarmetraAmalID), Nothing)
            If OBJ.ToDec(SelectedID, Nothing) = 0 Then Exit Sub

            GarmetraAmalID.Text = SelectedID
            ' Reuses the ID box's KeyDown handler, with Nothing arguments, to load the order into
            ' the form; Fm.SelectedTreeCostID below reads TreeCostID.Text after this load.
            GarmetraAmalID_KeyDown(Nothing, Nothing)

            ' Rows with Del=1 are excluded, and TOP(1) with a descending order returns a single
            ' row even if several match.
            Dim SQL = "SELECT TOP(1) a.FatoraID, FatoraType  FROM TblGarmetraAmal a " &
                  " WHERE a.GarmetraAmalID=" & OBJ.ToDec(SelectedID, Nothing) & "" &
                      "  AND a.Del<>1 ORDER BY a.GarmetraAmalID DESC"

            Dim Ds = OBJ.GetDataTable(SQL)
            If IsNothing(Ds) OrElse Ds.Rows.Count = 0 Then Exit Sub

            Dim Obj1 = Ds.Rows(0)("FatoraID") 'إذا لم تكون هناك فاتورة فأنها سوف تكون صفراً
            Dim Obj2 = Ds.Rows(0)("FatoraType")
            ' Both the invoice ID and its type must be non-zero; if either is zero, no invoice
            ' form opens.
            If Obj1 = 0 Or Obj2 = 0 Then Exit Sub

            'فتح الفاتورة
            Dim Fm As New FrmFatora
            Fm.Text = ""
            Fm.MinimizeBox = 0
            Fm.FormType_Number = 5
            Fm.DocumentType_Sheet = Obj2
            If Obj1 <> 0 Then Fm.SelectedFatoraID = Obj1

            Fm.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text, Nothing)
            ' ShowDialog with Me as owner blocks this handler until the invoice form closes.
            Fm.ShowDialog(Me)

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmGarmetraAmal.BarFatoraTemp_ItemClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try

    End Sub

    '================================================ (تحمـيل امـر العمل)
    Private Sub BarGarmetraAmalTahmeel_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarGarmetraAmalTahmeel.ItemClick
        Try
            Dim SelectedID As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colGarmetraAmalID), Nothing)
            If OBJ.ToDec(SelectedID, Nothing) = 0 Then Exit Sub

            GarmetraAmalID.Text = SelectedID
            GarmetraAmalID_KeyDown(Nothing, Nothing)

            ' Unlike the invoice action there is no permission check here; the cost step acts on
            ' the order the KeyDown call just loaded.
            BtnGarmetraAmalTahmelCost_Click(Nothing, Nothing)

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmGarmetraAmal.BarGarmetraAmalTahmeel_ItemClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub BarAmalCost_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarAmalCost.ItemClick
        Try
            Dim SelectedID As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colGarmetraAmalID), Nothing)
            If OBJ.ToDec(SelectedID, Nothing) = 0 Then Exit Sub

            GarmetraAmalID.Text = SelectedID
            GarmetraAmalID_KeyDown(Nothing, Nothing)

            ' Same select-and-load pattern, then hands off to BtnAmalCostTahmel_Click.
            BtnAmalCostTahmel_Click(Nothing, Nothing)

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmGarmetraAmal.BarAmalCost_ItemClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub BarGarmetraAmalClose_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarGarmetraAmalClose.ItemClick
        Try
            Dim SelectedID As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colGarmetraAmalID), Nothing)
            If OBJ.ToDec(SelectedID, Nothing) = 0 Then Exit Sub

            GarmetraAmalID.Text = SelectedID
            GarmetraAmalID_KeyDown(Nothing, Nothing)

            ' Same select-and-load pattern, then hands off to BtnGarmetraAmalClose_Click.
            BtnGarmetraAmalClose_Click(Nothing, Nothing)

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmGarmetraAmal.BarGarmetraAmalClose_ItemClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the mirror boxes in step, for example ID 12 and name " Cut " give "12-Cut"; it runs
    ''' only when the name or description changes, not when the ID changes.
    ''' </summary>
    Private Sub GarmetraAmalName_AmarAmalWasf_EditValueChanged(sender As Object, e As EventArgs) Handles GarmetraAmalName.EditValueChanged, AmarAmalWasf.EditValueChanged
        GarmetraAmalName_2.Text = GarmetraAmalID.Text & "-" & GarmetraAmalName.Text.Trim
        AmarAmalWasf_2.Text = AmarAmalWasf.Text.Trim
    End Sub

    ''' <summary>
    ''' Saves the cost line being edited: a zero IDNumber writes a new order/account row, and any
    ''' other value updates that row in place from the GroupAmalCost controls.
    ''' </summary>
    Private Sub BtnAddAmalCost_Click(sender As Object, e As EventArgs) Handles BtnAddAmalCost.Click
        Try
            If OBJ.ToDec(GarmetraAmalID.Text, Nothing) = 0 Then
                XtraMessageBox.Show("يجب إختيار أمر العمل أولاً", "الإضافة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' With no account chosen, the picker opens instead of saving, so the user has to press
            ' add again after picking.
            If OBJ.ToDec(AmalTreeID.Text, Nothing) = 0 Then Call AmalTreeName_ButtonClick(Nothing, Nothing) : Exit Sub

            '---------------------------------------
            If OBJ.ToDec(IDNumber.Text, Nothing) = 0 Then
                ' The filter keys the row by the order and account pair and is passed to
                ' ReplaceFieldRow together with the field values.
                Dim Rd As String = "GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text, Nothing) & " AND AmalTreeID=" & OBJ.ToDec(AmalTreeID.Text, Nothing) & ""

                Dim Objs As New Dictionary(Of String, Object) From {
                    {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                    {"AmalTreeID", OBJ.ToDec(AmalTreeID.Text, Nothing)},
                    {"AmalQema", OBJ.ToDec(AmalQema.Text, Nothing)},
                    {"AmalNote", AmalNote.Text.Trim()}
                }

                ERR = OBJ.ReplaceFieldRow("TblGarmetraAmalAndTree", Rd, Objs)

                ' ERR is the shared result string, where an empty or whitespace value means
                ' success.
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل بشكل صحيح" & vbNewLine & ERR, "FrmGarmetraAmal.BtnAddAmalCost_Click", Me, MessageBoxIcon.Hand)
                End If

                ' Refreshes the grid and then reopens the picker, so the next account can be
                ' entered straight away; both steps run even if the save reported an error.
                Call FillTreeFromGroupGrid("")
                Call AmalTreeName_ButtonClick(Nothing, Nothing)
            Else
                ' An existing line is selected by IDNumber and updated from GroupAmalCost's
                ' controls; the picker is not reopened on this path.
                Dim SQL As String = "SELECT * FROM TblGarmetraAmalAndTree WHERE IDNumber=" & OBJ.ToDec(IDNumber.Text, Nothing) & ""
                ERR = OBJ.UpdateRowByQuery(SQL, GroupAmalCost)
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل بشكل صحيح" & vbNewLine & ERR, "FrmGarmetraAmal.BtnAddAmalCost_Click", Me, MessageBoxIcon.Hand)
                End If
                Call FillTreeFromGroupGrid("")
            End If

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmGarmetraAmal.BtnAddAmalCost_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' With no line loaded, the button clears the edit controls instead of deleting anything.
    ''' </summary>
    Private Sub BtnRemoveAmalCost_Click(sender As Object, e As EventArgs) Handles BtnRemoveAmalCost.Click
        Try
            If OBJ.ToDec(IDNumber.Text, Nothing) = 0 Then
                OBJ.ClearControls(GroupAmalCost, "CLEAR")
                AmalTreeName.Select()
                Exit Sub
            End If

            If OBJ.ToDec(GarmetraAmalID.Text, Nothing) = 0 Then
                XtraMessageBox.Show("يجب إختيار أمر العمل أولاً", "الإضافة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim TreeNum As String = GridView2.GetFocusedRowCellDisplayText(colAmalTreeName)
            ' The confirmation defaults to No (Button2), so pressing Enter does not delete.
            If XtraMessageBox.Show("هل تريد تأكـيـد حذف الحسـاب [ " & TreeNum & " ] من قيد تكلفة العـمل ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub

            ' The row deleted is chosen by the focused GridView2 row's account and the current
            ' order, not by the IDNumber that gated this path.
            Dim SQL As String = "DELETE FROM TblGarmetraAmalAndTree WHERE AmalTreeID=" & OBJ.ToDec(GridView2.GetFocusedRowCellDisplayText(colAmalTreeID), Nothing) &
                                " AND GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text, Nothing) & ""
            ERR = OBJ.SqlCommand(SQL, False)
            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل بشكل صحيح" & vbNewLine & ERR, "FrmGarmetraAmal.BtnRemoveAmalCost_Click", Me, MessageBoxIcon.Hand)
            End If

            Call FillTreeFromGroupGrid("")

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmGarmetraAmal.BtnRemoveAmalCost_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' Account picker: the delete button is passed to KeyDown as a Delete key to clear the fields,
    ''' and otherwise one FrmSearchTree instance is reused and is recreated only if it is missing or
    ''' disposed.
    ''' </summary>
    Private Sub AmalTreeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles AmalTreeName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ' Marking the click lets AmalTreeName_Click consume it, so the same press does not
            ' also open the picker.
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            AmalTreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If TempFrmSearchTree Is Nothing OrElse TempFrmSearchTree.IsDisposed Then TempFrmSearchTree = New FrmSearchTree
        ' Lists only accounts that never appear as a TreeParentID, meaning accounts with no
        ' children.
        TempFrmSearchTree.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        TempFrmSearchTree.ChildOnly = False
        TempFrmSearchTree.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text, Nothing)

        If ProgDr("TreeType") = 1 Then 'IF Branchs Seperated ,Then...
            TempFrmSearchTree.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If

        TempFrmSearchTree.RememberStateKey = "FrmGarmetraAmal|Tree_Amal"
        TempFrmSearchTree.ShowDialog()
        ' A TreeID of 0 means the dialog closed without a selection; focus returns to the box and
        ' the current values stay.
        If TempFrmSearchTree.TreeID = 0 Then AmalTreeName.Select() : Exit Sub
        AmalTreeID.Text = TempFrmSearchTree.TreeID
        AmalTreeName.Text = TempFrmSearchTree.TreeName
    End Sub

    ''' <summary>
    ''' VB's And binds tighter than Or, so this reads ((StopAutoSelectUnity=1 AndAlso Enter) And
    ''' empty text) Or Up Or Down: Up or Down always open the picker, while Enter opens it only when
    ''' the setting is 1 and the box is empty.
    ''' </summary>
    Private Sub AmalTreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles AmalTreeName.KeyDown
        '-----------------------------------------
        If (ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter) And
            AmalTreeName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then

            Call AmalTreeName_ButtonClick(Nothing, Nothing) : Exit Sub
        End If

        ' Unless the editor allows free typing (Standard style), Backspace or Delete clears the
        ' name and the hidden ID together.
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If AmalTreeName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                AmalTreeName.Text = ""
                AmalTreeID.Text = ""
            End If
        End If
    End Sub

    Private Sub AmalTreeName_Click(sender As Object, e As EventArgs) Handles AmalTreeName.Click
        ' A click that came from the delete button is consumed and ignored here.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If AmalTreeName.Properties.TextEditStyle <> TextEditStyles.Standard Then AmalTreeName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub AmalQema_Leave(sender As Object, e As EventArgs) Handles AmalQema.Leave
        Dim Txt = TryCast(sender, TextEdit)
        If Not IsNothing(Txt) Then
            ' The typed text goes through CalcQema and is then formatted with "n3", for example
            ' 1234.5 becomes "1,234.500" with culture-dependent separators.
            Txt.Text = OBJ.ToDec(CalcQema(Txt.Text.Trim), "n3")
        End If
    End Sub

    Private Sub XtraTabControl1_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles XtraTabControl1.SelectedPageChanged
        ' Tabs are compared by Name, and the first input of the selected tab gets focus.
        If XtraTabControl1.SelectedTabPage.Name = XtraTabPageGarmetraAmal.Name Then
            GarmetraAmalName.Select()
        ElseIf XtraTabControl1.SelectedTabPage.Name = XtraTabPageAmalCost.Name Then
            AmalTreeName.Select()
        End If
    End Sub

    '================================================ (GridView2 => double click)
    Private Sub GridView2_DoubleClick(sender As Object, e As EventArgs) Handles GridView2.DoubleClick
        Dim Args = TryCast(e, DXMouseEventArgs)
        Dim View = TryCast(sender, GridView)
        ' The hit test means only double-clicks on a row or cell load a line; clicks on headers or
        ' empty space do nothing.
        Dim Info As GridHitInfo = View.CalcHitInfo(Args.Location)
        If Info.InRow OrElse Info.InRowCell Then
            If OBJ.ToDec(GridView2.GetFocusedRowCellDisplayText(colIDNumber), Nothing) <> 0 Then
                Dim IDNumberTxt As Object = OBJ.ToDec(GridView2.GetFocusedRowCellDisplayText(colIDNumber), Nothing)
                SkipEvent = True
                '---------------------------------
                OBJ.ClearControls(GroupAmalCost, "CLEAR")
                ' The subquery adds the account's display text, for example TreeNum "1101" and
                ' TreeName "Cash" give "1101-Cash", so the name box shows the same format the
                ' picker shows.
                Dim SQL As String = "SELECT *, " & _
                    "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.AmalTreeID) AS AmalTreeName " & _
                    "FROM TblGarmetraAmalAndTree a WHERE IDNumber=" & IDNumberTxt
                ERR = OBJ.GetDataRowByQuery(SQL, GroupAmalCost)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmGarmetraAmal.GridView2_DoubleClick", Me, MessageBoxIcon.Hand)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each call increments _workOrderBalanceVersion and captures the order text, branch and
    ''' currency, and the shown balance is cleared at once. After the await, the result is applied
    ''' only if the form is alive, no newer call has started and the same order and branch are still
    ''' shown. For example, if call A (version 4) finishes after call B (version 5) has started, A's
    ''' result is dropped.
    ''' </summary>
    Private Async Function RefreshWorkOrderBranchBalanceAsync() As Task
        _workOrderBalanceVersion += 1
        Dim RequestVersion As Long = _workOrderBalanceVersion
        Dim GarmetraAmalText As String = GarmetraAmalID.Text
        Dim BranchTreeID As Long = CLng(OBJ.ToDec(TreeID.Text, Nothing))
        Dim CurrID As Long = CLng(SysCurrID)
        _workOrderBranchBalance = Nothing
        TreeMelsavel.Text = ""
        ' A branch ID of zero or less leaves the box empty and sends no query.
        If BranchTreeID <= 0 Then Return

        ' The system currency is passed for both currency arguments.
        Dim Balance As SilaScopedAccountBalanceResult = Await SilaScopedAccountBalance.ReadCurrentAsync(OBJ.SQLconn.ConnectionString, BranchTreeID, CurrID, CurrID)
        If Not IsDisposed AndAlso Not Disposing AndAlso RequestVersion = _workOrderBalanceVersion AndAlso
            GarmetraAmalText = GarmetraAmalID.Text AndAlso BranchTreeID = CLng(OBJ.ToDec(TreeID.Text, Nothing)) AndAlso
            SilaScopedAccountBalance.IsLocallyCurrent(Balance) Then
            _workOrderBranchBalance = Balance
            TreeMelsavel.ToolTip = Balance.ScopeLabel
            TreeMelsavel.AccessibleDescription = Balance.ScopeLabel
            ' An incomplete balance shows blank text, while the tooltip and accessible description
            ' still carry the scope label.
            TreeMelsavel.Text = If(Balance.IsComplete, Balance.Amount.Value.ToString("n3"), "")
        End If
    End Function

End Class
