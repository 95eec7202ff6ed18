''' <summary>
''' A lookup dialog that lists rows from a caller-chosen table, filters them by a name column as the
''' user types, and hands back the chosen row's id and name through Returnedid and ReturnedName.
''' Before showing the form, the caller must set Tbl_Name, Col_Id, Col_Name and a base Query to
''' which a WHERE clause can be appended. Pressing Enter, double-clicking, or having the filter
''' narrow to a single match (when Frm_load is 0) fills the return properties and closes the form.
''' From the same dialog, the user can also add the typed name as a new row or delete the focused
''' row.
''' </summary>
Public Class FrmSearchPres
    Public Property Frm_load As Long = 0
    Public Property Tbl_Name As String
    Public Property Col_Id As String
    Public Property Col_Name As String
    Public Property Returnedid As Long
    Public Property ReturnedName As String
    Public Property Query As String
    Dim SQL As String

    Private Sub FrmSearchPres_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Runs the filter once with the current text so the grid is filled on open; buffering is
        ' set afterwards, so this first query is not delayed.
        Txt_Search_EditValueChanged(Nothing, Nothing)
        Txt_Search.Select()
        Txt_Search.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered
        Txt_Search.Properties.EditValueChangedDelay = 400

    End Sub

    ''' <summary>
    ''' Only the text before the first hyphen is kept, so "abc-12" becomes "abc". Assigning Text
    ''' fires this handler again, and that second call runs the query.
    ''' </summary>
    Private Sub Txt_Search_EditValueChanged(sender As Object, e As EventArgs) Handles Txt_Search.EditValueChanged
        If Txt_Search.Text.Trim.Split("-"c).Length > 1 Then
            Txt_Search.Text = Txt_Search.Text.Trim.Split("-"c)(0)
            Exit Sub
        End If
        Dim WhereEquation As String = Txt_Search.Text.Trim
        ' Spaces become wildcards, so "amox 500" matches any name containing "amox" followed later
        ' by "500".
        WhereEquation = VelratoSqlText.EscapeLikeText(WhereEquation).Replace(" ", "%")
        SQL = ""
        ' An empty search runs Query unfiltered.
        If WhereEquation.Trim <> "" Then
            If Not SQL.Contains("WHERE") Then
                SQL = " WHERE " & Col_Name & " LIKE N'%" & WhereEquation & "%'"
            Else
                SQL = " AND " & Col_Name & " LIKE N'%" & WhereEquation & "%'"
            End If
        End If
        OBJ.FillDataGrid(GridControl1, Query & SQL, False)
        ' When exactly one row matches and Frm_load is 0, that row is picked and the form closes
        ' without user action.
        If GridView1.RowCount = 1 And Frm_load = 0 Then
            GridControl1.Select()
            GridView1_KeyDown(Nothing, Nothing)
            Exit Sub
        End If
        ' Any other result clears the return values, so a stale pick from an earlier match is not
        ' returned.
        Returnedid = 0
        ReturnedName = ""
    End Sub

    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        ' A Nothing argument comes from internal calls such as double-click or auto-pick, and is
        ' handled like Enter.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            If Not GridView1.RowCount = 0 AndAlso Not IsNothing(GridView1.GetFocusedRowCellValue(G_name)) Then
                Returnedid = OBJ.ToDec(GridView1.GetFocusedRowCellValue(G_no), Nothing)
                ReturnedName = GridView1.GetFocusedRowCellValue(G_name).ToString.Trim
                Me.Close()
            End If
        ElseIf Not IsNothing(e) AndAlso e.KeyCode = Keys.Delete Then
            ' The default button is No, and any answer other than No proceeds to delete.
            If DevExpress.XtraEditors.XtraMessageBox.Show("Do you want to confirm deletion of this item?", "Delete", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Warning, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> DialogResult.No Then
                Dim DeletedId As Long = OBJ.ToDec(GridView1.GetFocusedRowCellValue(G_no), Nothing)
                Dim DeletedName As String = Convert.ToString(GridView1.GetFocusedRowCellValue(G_name)).Trim
                ' The row is removed from the table first, then from the grid, and the deletion is
                ' then logged.
                OBJ.DeleteRowByQuery("DELETE FROM " & Tbl_Name & " WHERE " & Col_Id & "=" & OBJ.ToDec(GridView1.GetFocusedRowCellValue(G_no), Nothing))
                GridView1.DeleteRow(GridView1.FocusedRowHandle)
                SetUserHistory(0, DeletedId, "حذف بند وصفة طبية", "حذف بند وصفة طبية [ " & DeletedName & " ]  عند الساعة: " & Now & " ")
            End If
        End If
    End Sub


    Private Sub GridView1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles GridView1.KeyPress
        ' A key typed in the grid sends focus back to the search box with the caret at the end.
        If Not CStr(e.KeyChar) = "" Then
            Txt_Search.Select()
            Txt_Search.SelectionStart = Txt_Search.Text.Length
        End If
    End Sub

    Private Sub GridView_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        GridView1_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub FrmSearchPres_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GridControl1.Select()
        End If
    End Sub

    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged
        ' Renumbers the G_i column 1..n whenever rows are added or removed.
        For i As Integer = 0 To GridView1.RowCount - 1
            GridView1.SetRowCellValue(i, G_i, i + 1)
        Next
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Returnedid = 0
        ReturnedName = ""
        Me.Close()
    End Sub

    Private Sub Txt_Search_KeyDown(sender As Object, e As KeyEventArgs) Handles Txt_Search.KeyDown
        ' Enter in the search box cancels when the box is empty and otherwise tries to add the
        ' typed name.
        If e.KeyCode = Keys.Enter Then
            If Txt_Search.Text.Trim = "" Then
                btn_cancel_Click(Nothing, Nothing)
            Else
                btn_add_med_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub Txt_Search_Enter(sender As Object, e As EventArgs) Handles Txt_Search.Enter
        Txt_Search.SelectAll()
        OBJ.ChangeLanguage("en")
    End Sub

    Private Sub btn_add_med_Click(sender As Object, e As EventArgs) Handles btn_add_med.Click
        ' An exact existing name causes a silent exit, so duplicates are not inserted.
        If OBJ.CheckRecordExsist("SELECT " & Col_Name & " FROM " & Tbl_Name & " WHERE " & Col_Name & "=N'" & Txt_Search.Text.Trim.Replace("'", "''") & "'") = True Then Exit Sub
        Dim Entry As New Dictionary(Of String, Object)
        Entry.Add(Me.Col_Name, Txt_Search.Text.Trim)
        ERR = OBJ.AddFieldRow(Tbl_Name, Entry)
        ' A non-empty ERR means the insert failed; its details are shown and the refresh is
        ' skipped.
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSearchPres.btn_add_med_Click", Me, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Re-filters so the new row appears; if it is the only match and Frm_load is 0, the form
        ' picks it and closes.
        Txt_Search_EditValueChanged(Nothing, Nothing)
        SetUserHistory(0, 0, "إضافة بند وصفة طبية", "إضافة بند وصفة طبية [ " & Txt_Search.Text.Trim & " ]  عند الساعة: " & Now & " ")
    End Sub

End Class
