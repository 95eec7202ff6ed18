''' <summary>
''' A lookup dialog over one table of name records: the caller sets the table and column names plus
''' a base Query, and the form lists, filters, adds, renames and deletes rows. Each search turns the
''' text into a LIKE filter, appends it to Query, refills the grid and renumbers the index column.
''' Choosing a row (Enter, double-click, or a lone match while Frm_load is 0) fills ReturnedNo,
''' ReturnedName and ReturnedDel and closes the form. Esc, or Enter on an empty box, clears them and
''' closes with Cancel. _isBindingGrid stops RowCountChanged from renumbering while the grid is
''' being refilled.
''' </summary>
Public Class FrmSearchAddRemove
    Public Property Frm_load As Long = 0
    Public Property Tbl_Name As String
    Public Property Col_Id As String
    Public Property Col_Name As String
    Public Property Col_5 As String
    Public Property Col_6 As String

    Public Property ReturnedNo As Long
    Public Property ReturnedName As String
    Public Property ReturnedDel As String
    Public Property Query As String
    Dim SQL As String

    Private Sub FrmSearchPres_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Runs one search with the empty box so the grid first shows all of Query; the buffered
        ' mode set afterwards delays later typing by 400 ms, so a query does not run on every
        ' keystroke.
        TxtSearch_EditValueChanged(Nothing, Nothing)
        TxtSearch.Select()
        TxtSearch.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered
        TxtSearch.Properties.EditValueChangedDelay = 400
    End Sub

    Private Sub TxtSearch_EditValueChanged(sender As Object, e As EventArgs) Handles TxtSearch.EditValueChanged
        ' Keeps only the text before the first hyphen, so "Cairo - X" becomes "Cairo ". Changing
        ' Text raises this event again, and that call runs the search, so this pass stops here.
        If TxtSearch.Text.Trim.Split("-"c).Count > 1 Then
            TxtSearch.Text = TxtSearch.Text.Trim.Split("-"c)(0)
            Exit Sub
        End If
        Dim Search As String = TxtSearch.Text.Trim
        ' Spaces become % wildcards, so "new york" filters with LIKE N'%new%york%' and matches the
        ' words in order with anything between them. Single quotes are doubled for the SQL
        ' literal.
        Search = VelratoSqlText.EscapeLikeText(Search).Replace(" ", "%").Replace("'", "''")

        SQL = ""

        If Not Search.Trim = "" Then
            ' SQL was cleared just above, so the WHERE branch is the one taken; Query is therefore
            ' expected to carry no WHERE clause of its own.
            If SQL.Contains("WHERE") = False Then
                SQL = " WHERE " & Col_Name & " LIKE N'%" & Search & "%'"
            Else
                SQL = " AND " & Col_Name & " LIKE N'%" & Search & "%'"
            End If
        End If

        ' While this flag is set, RowCountChanged skips renumbering; the grid is renumbered once
        ' after the refill completes.
        _isBindingGrid = True
        GridControl1.BeginUpdate()
        GridView1.BeginDataUpdate()
        Try
            OBJ.FillDataGrid(GridControl1, Query & SQL, False)
        Finally
            GridView1.EndDataUpdate()
            GridControl1.EndUpdate()
            _isBindingGrid = False
        End Try
        UpdateGridIndexSequence()

        ' A lone match while Frm_load is 0 is picked at once, because KeyDown treats a Nothing
        ' argument as Enter. In every other case the return values are cleared, so an earlier pick
        ' does not survive.
        If GridView1.RowCount = 1 And Frm_load = 0 Then
            GridControl1.Select()
            GridView1_KeyDown(Nothing, Nothing)
        Else
            ReturnedNo = 0
            ReturnedName = ""
            ReturnedDel = 0
        End If
    End Sub

    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        ' e is Nothing when selection is triggered from code, such as load, double-click or a
        ' single search match.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            If GridView1.RowCount = 0 Then Exit Sub
            If IsNothing(GridView1.GetFocusedRowCellValue(GridName)) Then Exit Sub

            ReturnedNo = OBJ.ToDec(GridView1.GetFocusedRowCellValue(GridNo), Nothing)
            ReturnedName = GridView1.GetFocusedRowCellValue(GridName).ToString.Trim
            ReturnedDel = OBJ.ToDec(GridView1.GetFocusedRowCellValue(GridDel), Nothing)

            Me.Close()

        ElseIf Not IsNothing(e) AndAlso e.KeyCode = Keys.Delete Then
            ' The confirmation defaults to its second button, so a stray Enter does not delete.
            If DevExpress.XtraEditors.XtraMessageBox.Show("هـل تريد حذف العنصر المحدد؟", "الحذف", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub

            Dim Id = OBJ.ToDec(GridView1.GetFocusedRowCellValue(GridNo), Nothing)

            ' Deletion stops silently if the id is still referenced. Currencies are checked
            ' against three tables; every other table is checked against TblWelvezoNaqlCity.
            If Tbl_Name = "TblCurrency" Then
                If OBJ.CheckRecordExsist("SELECT CurrID FROM TblProgSetting WHERE CurrID=" & Id) Then
                    Exit Sub
                End If
                If OBJ.CheckRecordExsist("SELECT CurrID FROM TblQaid WHERE CurrID=" & Id) Then
                    Exit Sub
                End If
                If OBJ.CheckRecordExsist("SELECT CurrID FROM TblFatoraHaraka WHERE CurrID=" & Id) Then
                    Exit Sub
                End If
            Else
                If OBJ.CheckRecordExsist("SELECT WelvezoNaqlCityID FROM TblWelvezoNaqlCity WHERE WelvezoNaqlCityID=" & Id) Then
                    Exit Sub
                End If
            End If

            ' Only rows with Del=0 are removed. The grid row is dropped, then the search reruns so
            ' the list and its numbering are refreshed.
            OBJ.DeleteRowByQuery("DELETE FROM " & Tbl_Name & " WHERE " & Col_Id & "=" & OBJ.ToDec(GridView1.GetFocusedRowCellValue(GridNo), Nothing) & " AND Del=0")
            GridView1.DeleteRow(GridView1.FocusedRowHandle)

            TxtSearch_EditValueChanged(Nothing, Nothing)
        End If
    End Sub

    Private Sub GridView1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles GridView1.KeyPress
        ' Typing while the grid has focus sends focus back to the search box with the caret at the
        ' end, so the typed text goes on filtering.
        If Not e.KeyChar = "" Then
            TxtSearch.Select()
            TxtSearch.SelectionStart = TxtSearch.Text.Length
        End If
    End Sub

    Private Sub GridView_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        GridView1_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub FrmSearchPres_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' VelratoEscClose.ShouldClose decides whether a plain Esc closes the form. Up or Down
        ' pressed from any control moves focus into the grid.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            CloseFromEsc()
            Exit Sub
        End If
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GridControl1.Select()
        End If
    End Sub

    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged
        If _isBindingGrid Then Exit Sub

        UpdateGridIndexSequence()
    End Sub

    Private Sub UpdateGridIndexSequence()
        ' Lists of more than 300 rows are not renumbered, because each cell is written separately.
        If GridView1.RowCount > SearchIndexUpdateRowLimit Then Exit Sub

        GridView1.BeginDataUpdate()
        Try
            For i As Integer = 0 To GridView1.RowCount - 1
                ' Row handles 0..n-1 receive index values 1..n.
                GridView1.SetRowCellValue(i, GridIndix, i + 1)
            Next
        Finally
            GridView1.EndDataUpdate()
        End Try
    End Sub

    Private Sub CloseFromEsc()
        ReturnedNo = 0
        ReturnedName = ""
        ReturnedDel = 0
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Me.Close()
    End Sub

    Private Sub Txt_Search_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtSearch.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter on an empty box cancels. Otherwise the typed text is offered as a new record.
            If TxtSearch.Text.Trim = "" Then
                CloseFromEsc()
                Exit Sub
            End If

            BtnAdd_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub Txt_Search_Enter(sender As Object, e As EventArgs) Handles TxtSearch.Enter
        TxtSearch.SelectAll()
    End Sub

    Private Sub BtnAdd_Click(sender As Object, e As EventArgs) Handles BtnAdd.Click
        ' An exact name that already exists is not added again. New currencies also require the
        ' multi-currency access right.
        If OBJ.CheckRecordExsist("SELECT " & Col_Name & " FROM " & Tbl_Name & " WHERE " & Col_Name & "=N'" & TxtSearch.Text.Trim.Replace("'", "''") & "'") Then Exit Sub
        If Tbl_Name = "TblCurrency" AndAlso Not GlobalVariables.FormAccess("تعدد العملات", False) Then Exit Sub
        ' The new row stores the trimmed name and Del=0. A non-empty ERR means the result could
        ' not be confirmed.
        ERR = OBJ.AddFieldRow(Tbl_Name, New Dictionary(Of String, Object) From {{Col_Name, TxtSearch.Text.Trim}, {"Del", 0}})
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSearchAddRemove.BtnAdd_Click", Me, MessageBoxIcon.Exclamation)
            Exit Sub
        End If


        ' Clearing the box reloads the full list, which then includes the new row.
        TxtSearch.Text = ""
        TxtSearch_EditValueChanged(Nothing, Nothing)
    End Sub

    Private Sub gridView1_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles GridView1.PopupMenuShowing
        ' Right-clicking a row copies its name into the box, then asks for a new name with the old
        ' one as the default.
        If IsNothing(GridView1.FocusedRowHandle) OrElse GridView1.FocusedRowHandle < 0 Then Exit Sub
        If e.HitInfo.InRow Then
            TxtSearch.Text = GridView1.GetFocusedRowCellDisplayText(GridName)

            Dim Ans = DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال الاســم الجديد...", "تغيير الاسـم", TxtSearch.Text.Trim)
            If Not IsNothing(Ans) AndAlso Not Ans.ToString.Trim = "" Then

                ' The row id is taken from the displayed GridNo text. The box is then set to the
                ' new name and the list is reloaded, even when the update reports an error.
                ERR = OBJ.SqlCommand("UPDATE " & Tbl_Name & " SET " & Col_Name & "=N'" & Ans.Trim.Replace("'", "''") & "' WHERE " & Col_Id & "=" & GridView1.GetFocusedRowCellDisplayText(GridNo), False)
                If Not ERR.Trim = "" Then DevExpress.XtraEditors.XtraMessageBox.Show("خطأ في تعديل الاسـم", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)

                TxtSearch.Text = Ans
                TxtSearch_EditValueChanged(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        ' Each wheel event moves focus by exactly one row, whatever the size of its delta. Marking
        ' it handled suppresses the grid's own scrolling.
        If GridView1.RowCount <= 0 Then Exit Sub

        GridView1.Focus()
        Dim focusedRowHandle As Integer = GridView1.FocusedRowHandle
        If e.Delta > 0 Then
            If focusedRowHandle > 0 Then
                GridView1.FocusedRowHandle = focusedRowHandle - 1
            End If
        ElseIf focusedRowHandle < GridView1.RowCount - 1 Then
            GridView1.FocusedRowHandle = focusedRowHandle + 1
        End If
        DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
    End Sub

    Private _isBindingGrid As Boolean = False
    Private Const SearchIndexUpdateRowLimit As Integer = 300
End Class
