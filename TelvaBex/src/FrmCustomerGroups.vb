' Maintains customer groups and the ledger accounts linked to each one: the group record lives in
' TblCustomerGroup and its account links in TblCustomerGroupTree, which are listed in
' GridControl1. A group is chosen through the search dialog or by typing its ID. Either way its
' row is loaded into the form's controls, and FillGrid refreshes the grid. Throughout the form, a
' CustomerGroupID that converts to 0 marks a new, unsaved group. Saving a new group inserts it,
' recovers its ID and then opens the account picker; saving an existing group updates it and
' clears any soft-delete mark. Deletion only sets Del, and saves, deletes, views by ID and prints
' each write a user-history entry.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid
Public Class FrmCustomerGroups
    ''' <summary>
    ''' One picker instance is reused for every add, so BtnAddTreeToGroup_Click sets its filter,
    ''' grouping and state key again before each ShowDialog.
    ''' </summary>
    Dim TempFrmSearchTree As New FrmSearchTree

    ''' <summary>
    ''' Walks the control tree depth first, checking each control's children before its own tag. The
    ''' first control tagged "*" whose text is blank after trimming gets focus, and the walk stops
    ''' with False. Any exception during the walk also yields False.
    ''' </summary>
    Public Function CheckValidation(ByVal Container As Object) As Boolean
        Try
            For Each Ctl As Control In Container.Controls()
                If Ctl.HasChildren AndAlso Not CheckValidation(Ctl) Then Return False
                If Ctl.Tag = "*" Then
                    If Ctl.Text.Trim = "" Then
                        Ctl.Select()
                        Return False
                    End If
                End If
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Query is appended straight after the CustomerGroupID condition, so a caller's text must
    ''' continue the WHERE clause; every caller here passes an empty string.
    ''' </summary>
    Public Sub FillGrid(Optional ByVal Query As String = "")
        ' Grouping is cleared before reloading so rows from the previous group are not shown under
        ' old group headers.
        GridView1.ClearGrouping()
        ' The correlated subquery builds TreeParentName as the parent account's number and name
        ' joined by a hyphen, for example "12-Cash". Accounts without a matching parent get NULL
        ' there.
        Dim str = "SELECT *, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=b.TreeParentID) As TreeParentName FROM TblCustomerGroupTree a JOIN TblTree b ON a.TreeID=b.TreeID WHERE CustomerGroupID=" & OBJ.ToDec(CustomerGroupID.Text, Nothing) & Query
        OBJ.FillDataGrid(GridControl1, str, False)
    End Sub

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Access is checked against the form's Tag; when it is refused, a warning is shown and the
        ' form closes before any column setup or data load.
        If Not FormAccess(Me.Tag, False) Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Exit Sub
        End If
        ' With TreeType 1 the parent-name column is hidden, and otherwise the tree-type column is,
        ' so exactly one of the two stays visible.
        If ProgDr("TreeType") = 1 Then
            GridView1.Columns.ColumnByName(colTreeParentName.Name).Visible = False
        Else
            GridView1.Columns.ColumnByName(colTreeType.Name).Visible = False
        End If
        ' Opens the form on a blank record with an empty grid.
        BtnNew_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        If Not CheckValidation(GroupControl1) Then
            XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' A group ID of 0 takes the insert path, and any other ID takes the update path.
        If OBJ.ToDec(CustomerGroupID.Text, Nothing) = 0 Then

            Del.Text = 0
            SaveUser.Text = User
            SaveDate.Text = Format(Now, SysDateFormat)
            SaveTime.Text = Format(Now, "HH:mm:ss")
            Dim SaveOperation As SilaSaveStatusOperation = SaveStatus.BeginOperation()

            ' The insert reads its column values from the form's controls, which is why Del and
            ' the save stamps are filled into controls just above.
            ERR = OBJ.AddNewRowByTableName("TblCustomerGroup", Me, False, Nothing)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbCrLf & ERR, "FrmCustomerGroups.BtnSave_Click", Me, MessageBoxIcon.Hand)
                Exit Sub
            End If

            ' The new ID is recovered as the largest CustomerGroupID saved by the current user, so
            ' this read must follow the insert directly.
            CustomerGroupID.Text = OBJ.GetMaxID("TblCustomerGroup", "CustomerGroupID", "WHERE SaveUser=" & User)
            SaveStatus.ReportSaved(SaveOperation, "تم الحفظ")

            SetUserHistory(0, 0, "إضافة مجموعة عملاء", "إضافة مجموعة العملاء [ " & OBJ.ToDec(CustomerGroupID.Text, Nothing) & " - " & CustomerGroupName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            ' After a successful insert, the account picker opens at once so accounts can be
            ' linked to the new group.
            BtnAddTreeToGroup_Click(Nothing, Nothing)
        Else
            Dim ans As DialogResult
            ' A call with no event args, such as one made from code, skips the confirmation and is
            ' treated as Yes.
            If IsNothing(e) Then
                ans = DialogResult.Yes
            Else
                ans = XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
            End If
            If ans <> DialogResult.No Then
                Dim SaveOperation As SilaSaveStatusOperation = SaveStatus.BeginOperation()
                ERR = OBJ.UpdateRowByTableName("TblCustomerGroup", "CustomerGroupID", CustomerGroupID.Text, Me, False, False, Nothing)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل" & vbCrLf & ERR, "FrmCustomerGroups.BtnSave_Click", Me, MessageBoxIcon.Hand)
                    Exit Sub
                End If

                ' This second statement clears the soft-delete fields and stamps the edit user,
                ' date and time. Saving a group that was marked deleted therefore restores it.
                Dim cmdtext As String = "UPDATE TblCustomerGroup SET Del=0, EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "', DeleteUser=NULL, DeleteDate=NULL, DeleteTime=NULL WHERE CustomerGroupID=" & OBJ.ToDec(CustomerGroupID.Text, Nothing)
                ERR = OBJ.SqlCommand(cmdtext, False)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbCrLf & ERR, "FrmCustomerGroups.BtnSave_Click", Me, MessageBoxIcon.Hand)
                    Exit Sub
                End If
                SaveStatus.ReportSaved(SaveOperation, "تم الحفظ")
                ' Reloaded after an update, because the grid's rows depend on the group ID.
                FillGrid("")

                Dim str As String = "تعديل بيانات مجموعة العملاء [ " & OBJ.ToDec(CustomerGroupID.Text, Nothing) & " - " & CustomerGroupName.Text.Trim & " ]  عند الساعة: " & Now & " "
                SetUserHistory(0, 0, "تعديل مجموعة عملاء", str)
            End If
        End If
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' Nothing happens when no group is loaded.
        If Not OBJ.ToDec(CustomerGroupID.Text, Nothing) = 0 Then
            Dim ans As DialogResult = XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
            If ans <> DialogResult.No Then
                ' Soft delete: the row stays in TblCustomerGroup with Del=1 and the delete stamps,
                ' and the account links are left untouched.
                Dim cmdtext As String = "UPDATE TblCustomerGroup SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE CustomerGroupID=" & OBJ.ToDec(CustomerGroupID.Text, Nothing)
                ERR = OBJ.SqlCommand(cmdtext, False)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل" & vbCrLf & ERR, "FrmCustomerGroups.BtnDelete_Click", Me, MessageBoxIcon.Hand)
                    Exit Sub
                End If

                Dim str As String = "حذف مجموعة العملاء [ " & OBJ.ToDec(CustomerGroupID.Text, Nothing) & " - " & CustomerGroupName.Text.Trim & " ]  عند الساعة: " & Now & " "
                SetUserHistory(0, 0, "حذف مجموعة عملاء", str)

                ' Clears the form after the history entry has been written, because that entry
                ' still needs the deleted group's ID and name.
                BtnNew_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ' Clearing runs inside the loading scope, and ReportNew is called only after that scope
        ' has been disposed.
        Using SaveStatus.BeginLoading()
            OBJ.ClearControls(Me, "CLEAR")
            ' DBNull.Value.ToString is an empty string, so the three save-stamp fields end up
            ' blank.
            SaveUser.Text = DBNull.Value.ToString
            SaveDate.Text = DBNull.Value.ToString
            SaveTime.Text = DBNull.Value.ToString
            CustomerGroupName.Select()
            FillGrid("")
        End Using
        SaveStatus.ReportNew()
    End Sub

    ''' <summary>
    ''' The frame carries the title, who printed and when, the chosen group's name and the grid's
    ''' active filter. BtnPrint_Click applies it to the print link.
    ''' </summary>
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        Dim Frame As New VelratoReportFrameInfo With {
            .Title = "أسماء الحسابات في مجموعات العملاء",
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        Frame.AddFilter("المجموعة", CustomerGroupName.Text)
        Frame.AddGridFilter(GridView1)
        Return Frame
    End Function

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' Printing is skipped while no group is loaded.
        If Not OBJ.ToDec(CustomerGroupID.Text, Nothing) = 0 Then
            Dim printingSystem1 As New DevExpress.XtraPrinting.PrintingSystem
            Dim link1 As New DevExpress.XtraPrinting.PrintableComponentLink(printingSystem1)

            printingSystem1.Links.Add(link1)
            link1.Component = GridControl1
            SilaGridPrint.PrepareRightToLeft(link1)
            link1.RightToLeftLayout = True
            ' The frame is applied after the right-to-left setup and before CreateDocument, so the
            ' generated pages include it.
            VelratoReportFrame.Apply(link1, BuildPrintFrame())
            printingSystem1.ExportOptions.PrintPreview.DefaultFileName = "أسماء حسابات مجموعات العملاء"
            FrmReport.docViewer.DocumentSource = link1
            FrmReport.docViewer.Refresh()
            link1.CreateDocument()
            FrmReport.docViewer.Refresh()
            FrmReport.DocumentTitel = Me.Text
            FrmReport.DocumentNo = ""
            FrmReport.HesabNum = ""
            FrmReport.reciver_number = ""
            FrmReport.ShowDialog()
            ' The viewer's source is cleared before the link and printing system are disposed, so
            ' the viewer no longer refers to the disposed link.
            FrmReport.docViewer.DocumentSource = Nothing
            link1.Dispose()
            printingSystem1.Dispose()

            SetUserHistory(0, 0, "طباعة مجموعات العملاء", "طباعة قائمة مجموعات العملاء  عند الساعة: " & Now & " ")
        End If
    End Sub

    ''' <summary>
    ''' Runs on every key press in the ID box, not only on Enter. Each press reloads the row for the
    ''' current text and writes a view entry to the history.
    ''' </summary>
    Private Sub CustomerGroupID_KeyDown(sender As Object, e As KeyEventArgs) Handles CustomerGroupID.KeyDown
        Dim notFound As Boolean
        Using SaveStatus.BeginLoading()
            ERR = OBJ.GetDataRowByQuery("SELECT * FROM TblCustomerGroup  WHERE CustomerGroupID=" & OBJ.ToDec(CustomerGroupID.Text, Nothing), Me)
            ' notFound is True when the lookup returned no error text, and only then is the load
            ' reported.
            notFound = (ERR = "")
        End Using
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmCustomerGroups.CustomerGroupID_KeyDown", Me, MessageBoxIcon.Hand)
        End If
        If notFound Then SaveStatus.ReportLoaded()

        Dim str As String = "عرض بيانات مجموعة العملاء: [ " & OBJ.ToDec(CustomerGroupID.Text, Nothing) & " - " & CustomerGroupName.Text.Trim & " ]  عند الساعة: " & Now & " "
        SetUserHistory(0, 0, "عرض بيانات مجموعة عملاء", str)
    End Sub

    Private Sub BtnAddTreeToGroup_Click(sender As Object, e As EventArgs) Handles BtnAddTreeToGroup.Click
        Try
            ' With no group loaded, the user is warned and sent to the group search instead.
            If OBJ.ToDec(CustomerGroupID.Text, Nothing) = 0 Then
                XtraMessageBox.Show("يجب إختيار مجموعة أولاً", "الإضافة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                CustomerGroupName_ButtonClick(Nothing, Nothing)
                Exit Sub
            End If
            ' Limits the picker to accounts that are not the parent of any other account, which
            ' means leaf accounts only.
            TempFrmSearchTree.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
            TempFrmSearchTree.ChildOnly = False
            If ProgDr("TreeType") = 1 Then TempFrmSearchTree.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
            TempFrmSearchTree.RememberStateKey = "FrmCustomerGroups|Tree"
            TempFrmSearchTree.ShowDialog()
            ' A TreeID of 0 after the dialog closes ends the add, and this check is also what
            ' stops the repeated self-call below.
            If TempFrmSearchTree.TreeID = 0 Then Exit Sub

            ' The link row is identified by the group and account pair, and ReplaceFieldRow
            ' receives that condition together with the two values to write.
            Dim UPDwhere As String = "CustomerGroupID=" & OBJ.ToDec(CustomerGroupID.Text, Nothing) & " AND TreeID=" & TempFrmSearchTree.TreeID
            Dim UpdDic As New Dictionary(Of String, Object) From {
                {"CustomerGroupID", OBJ.ToDec(CustomerGroupID.Text, Nothing)},
                {"TreeID", TempFrmSearchTree.TreeID}
            }
            ERR = OBJ.ReplaceFieldRow("TblCustomerGroupTree", UPDwhere, UpdDic)
            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل بشكل صحيح" & vbCrLf & ERR, "FrmCustomerGroups.BtnAddTreeToGroup_Click", Me, MessageBoxIcon.Hand)
            End If
            FillGrid("")

            ' Re-opens the picker so several accounts can be added in a row. The chain continues
            ' until the picker returns TreeID 0.
            BtnAddTreeToGroup_Click(Nothing, Nothing)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmCustomerGroups.BtnAddTreeToGroup_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub BtnRemoveTreeFromGroup_Click(sender As Object, e As EventArgs) Handles BtnRemoveTreeFromGroup.Click
        Try
            If OBJ.ToDec(CustomerGroupID.Text, Nothing) = 0 Then
                XtraMessageBox.Show("يجب إختيار مجموعة أولاً", "الإضافة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                CustomerGroupName_ButtonClick(Nothing, Nothing)
                Exit Sub
            End If

            ' The focused row's account name is read only for the confirmation text, and No is the
            ' default button.
            Dim focused = GridView1.GetFocusedRowCellDisplayText(colTreeName)
            If XtraMessageBox.Show("هل تريد تأكـيـد حذف الحسـاب [ " & focused & " ] من مجموعة [ " & CustomerGroupName.Text & " ] ؟", "تأكيد الـحـذف",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub

            ' The account ID comes from the focused row's display text, and the group ID narrows
            ' the delete to this group's link.
            Dim cmdstr As String = "DELETE FROM TblCustomerGroupTree WHERE TreeID=" & OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colTreeID), Nothing) & " AND CustomerGroupID=" & OBJ.ToDec(CustomerGroupID.Text, Nothing)
            ERR = OBJ.SqlCommand(cmdstr, False)
            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل بشكل صحيح" & vbCrLf & ERR, "FrmCustomerGroups.BtnRemoveTreeFromGroup_Click", Me, MessageBoxIcon.Hand)
            End If

            FillGrid("")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmCustomerGroups.BtnRemoveTreeFromGroup_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub CustomerGroupName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles CustomerGroupName.ButtonClick
        ' The search query aliases the ID as both i and no, and ReturnedNo of 0 means nothing was
        ' picked.
        Dim Frm As New FrmSearch With {
            .Query = "SELECT CustomerGroupID AS i, CustomerGroupID AS no, CustomerGroupName AS name FROM TblCustomerGroup"}
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "مجموعات العملاء"
        Frm.ShowDialog()
        If Not Frm.ReturnedNo = 0 Then
            Dim notFound As Boolean
            Using SaveStatus.BeginLoading()
                ' The ID and name are set inside the loading scope, and then the full row is read
                ' into the form's controls.
                CustomerGroupID.Text = Frm.ReturnedNo
                CustomerGroupName.Text = Frm.ReturnedName
                ERR = OBJ.GetDataRowByQuery("SELECT * FROM TblCustomerGroup WHERE CustomerGroupID=" & OBJ.ToDec(CustomerGroupID.Text, Nothing), Me)
                notFound = (ERR = "")
            End Using
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmCustomerGroups.CustomerGroupName_ButtonClick", Me, MessageBoxIcon.Hand)
            End If
            If notFound Then SaveStatus.ReportLoaded()
            FillGrid("")
        End If
    End Sub

    Private Sub CustomerGroupName_KeyDown(sender As Object, e As KeyEventArgs) Handles CustomerGroupName.KeyDown
        ' In VB, And binds tighter than Or, so this reads as (Enter with a blank name) or Up or
        ' Down. For example, pressing Down opens the search even when a name is present.
        If e.KeyCode = Keys.Enter And CustomerGroupName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            CustomerGroupName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Back and Delete clear the ID and name only when the editor is not in standard text
            ' style; in standard style, the keys edit the text normally.
            If Not CustomerGroupName.Properties.TextEditStyle = TextEditStyles.Standard Then
                CustomerGroupID.Text = ""
                CustomerGroupName.Text = ""
            End If
        End If
    End Sub
    Private Sub CustomerGroupName_Click(sender As Object, e As EventArgs) Handles CustomerGroupName.Click
        ' A click opens the search only in the same non-standard style, where the text cannot be
        ' typed.
        If Not CustomerGroupName.Properties.TextEditStyle = TextEditStyles.Standard Then CustomerGroupName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub FatoraAddSarNisba_DoubleClick(sender As Object, e As EventArgs) Handles FatoraAddSarNisba.DoubleClick
        Dim OutNisbat As Double = 0
        OutNisbat = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال نسـبـة الزيـادة عـلى سـعر البيع [" & FatoraSarType.Text & "] ...", "نسبة زيادة السعر", ""), Nothing)
        ' Any value between -1 and 1 is read as a fraction and scaled to a percent: 0.15 becomes
        ' 15 and 15 stays 15; -0.5 becomes -50 and -5 stays -5.
        If Math.Abs(OutNisbat) < 1 Then OutNisbat = OutNisbat * 100
        ' Tag holds the numeric percent for use in code, and Text shows it with a percent sign;
        ' for example, input 0.2 gives Tag 20 and Text "20 %".
        FatoraAddSarNisba.Tag = OutNisbat
        FatoraAddSarNisba.Text = OutNisbat & " %"
    End Sub

    Private Sub FatoraSarType_KeyDown(sender As Object, e As KeyEventArgs) Handles FatoraSarType.KeyDown
        If e.KeyCode = Keys.Delete Then
            ' Delete sets SelectedIndex to -1, leaving the price type with no selection.
            FatoraSarType.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Each wheel notch moves focus by one row instead of scrolling, and it stops at either end.
    ''' With 10 rows and row 9 focused, wheeling down keeps row 9.
    ''' </summary>
    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim CurrentRow As Integer = GridView1.FocusedRowHandle
            If e.Delta > 0 Then
                If CurrentRow > 0 Then GridView1.FocusedRowHandle = CurrentRow - 1
            Else
                If CurrentRow < GridView1.RowCount - 1 Then GridView1.FocusedRowHandle = CurrentRow + 1
            End If
            ' The event is marked handled so the grid does not also apply its own scroll.
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub

    Private Sub CustomerMaxMelsavel_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CustomerMaxMelsavel.KeyPress
        ' Keystrokes go through the shared AllowDicemal helper with 3 as its last argument.
        OBJ.AllowDicemal(CustomerMaxMelsavel, e, 3)
    End Sub

    Private Sub CustomerEstehqaqDay_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CustomerEstehqaqDay.KeyPress
        ' Same helper as CustomerMaxMelsavel, but with 0 as its last argument.
        OBJ.AllowDicemal(CustomerEstehqaqDay, e, 0)
    End Sub
End Class
