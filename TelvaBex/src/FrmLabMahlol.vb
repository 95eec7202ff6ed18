Imports System.Data.OleDb
Imports DevExpress.XtraEditors

Public Class FrmLabMahlol
    Property Frm_load As Long = 0
    Private Sub FrmLabMahlol_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Loading the form runs the same reset as the New button, so the grid, the name list and
        ' the proposed next number are ready before the user types anything.
        BtnNew_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Saving either inserts or updates. A row counts as existing only if it has this LabMahlolNo
    ''' and is not soft-deleted, so a number whose row has Del=1 takes the insert path.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' A number that converts to zero stops the save without any message.
        If OBJ.ToDec(lab_mahlol_no.Text) = 0 Then Exit Sub
        If lab_mahlol_name.Text.Trim = "" Then
            XtraMessageBox.Show("الرجـاء إدخـال اسـم المحلول أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' ISNULL(Del,0) treats a NULL Del as a live row. This is the same filter used by the grid
        ' and the name list.
        If OBJ.CheckRecordExsist("SELECT * FROM TblLabMahlol WHERE LabMahlolNo=" & OBJ.ToDec(lab_mahlol_no.Text) & " AND ISNULL(Del,0)<>1") = False Then
            ' The new row's values are taken from the controls on this form. An empty ERR string
            ' is read as success.
            ERR = OBJ.AddNewRowByTableName("TblLabMahlol", Me, False, Nothing)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmLabMahlol.BtnSave_Click", Me, MessageBoxIcon.Warning)
            Else
                ' After the insert, the save user, date and time are stamped on the row. Del is
                ' set to 0 so the row passes the live-row filters.
                OBJ.SqlCommand("UPDATE TblLabMahlol SET SaveUser=" & (User) & ", SaveDate='" & Format(Now, "yyyy-MM-dd") & "', SaveTime='" & Format(Now, "HH:mm:ss") & "', Del=0 WHERE LabMahlolNo=" & OBJ.ToDec(lab_mahlol_no.Text))
                Dim LogText As Object = "إضافة محلول معمل [ " & OBJ.ToDec(lab_mahlol_no.Text) & " - " & lab_mahlol_name.Text.Trim & " ]  عند الساعة: " & Now & " "
                SetUserHistory(0, OBJ.ToDec(lab_mahlol_no.Text), "إضافة محلول معمل", LogText)
            End If
        Else
            ' The default button is the second one, so pressing Enter declines the edit.
            If XtraMessageBox.Show("هل تريد تأكـيـد التعديل ؟", "تأكيد التعديل", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub
            ERR = OBJ.UpdateRowByTableName("TblLabMahlol", "LabMahlolNo", OBJ.ToDec(lab_mahlol_no.Text), Me, False, False, Nothing)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmLabMahlol.BtnSave_Click", Me, MessageBoxIcon.Warning)
            Else
                ' Edit stamps go into separate Edit columns, which leaves the original Save stamps
                ' untouched.
                OBJ.SqlCommand("UPDATE TblLabMahlol SET EditUser=" & (User) & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "' WHERE LabMahlolNo=" & OBJ.ToDec(lab_mahlol_no.Text))
                Dim LogText As Object = "تعديل محلول معمل [ " & OBJ.ToDec(lab_mahlol_no.Text) & " - " & lab_mahlol_name.Text.Trim & " ]  عند الساعة: " & Now & " "
                SetUserHistory(0, OBJ.ToDec(lab_mahlol_no.Text), "تعديل محلول معمل", LogText)
            End If
        End If
        ' The form is reset after either branch, including after a reported failure, so the user
        ' sees freshly reloaded data.
        BtnNew_Click(Nothing, Nothing)
    End Sub
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If OBJ.ToDec(lab_mahlol_no.Text) = 0 Then Exit Sub
        If lab_mahlol_name.Text.Trim = "" Then
            XtraMessageBox.Show("الرجـاء إدخـال اسـم المحلول أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        If XtraMessageBox.Show("هل تريد تأكـيـد الـحـذف ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub
        ' Deleting only marks the row with Del=1 and the delete stamps. The row stays in the table
        ' but drops out of the grid, the name list and the save existence check.
        ERR = OBJ.SqlCommand("UPDATE TblLabMahlol SET Del=1, DeleteUser=" & (User) & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE LabMahlolNo=" & OBJ.ToDec(lab_mahlol_no.Text))
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmLabMahlol.BtnDelete_Click", Me, MessageBoxIcon.Warning)
        Else
            Dim LogText As Object = "حذف محلول معمل [ " & OBJ.ToDec(lab_mahlol_no.Text) & " - " & lab_mahlol_name.Text.Trim & " ]  عند الساعة: " & Now & " "
            SetUserHistory(0, OBJ.ToDec(lab_mahlol_no.Text), "حذف محلول معمل", LogText)
        End If
        BtnNew_Click(Nothing, Nothing)
    End Sub
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ' Clearing, reloading and proposing a number happen in this order so the new number is not
        ' wiped by the clear.
        OBJ.ClearControls(Me, "CLEAR")
        OBJ.FillDataGrid(GridControl1, "SELECT * FROM TblLabMahlol WHERE ISNULL(Del,0)<>1 ORDER BY LabMahlolNo")
        OBJ.FillDxList(lab_mahlol_name, "SELECT * FROM TblLabMahlol WHERE ISNULL(Del,0)<>1", "LabMahlolName", "LabMahlolNo")
        ' The proposed number is the table's maximum LabMahlolNo plus one; for example, a maximum
        ' of 7 gives 8.
        lab_mahlol_no.Text = OBJ.GetMaxID("TblLabMahlol", "LabMahlolNo") + 1
        lab_mahlol_name.Select()
    End Sub
    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim ReportInfo As New VelratoReportFrameInfo With {.Title = "محاليل المعمل", .PrintedBy = Convert.ToString(UserCaption), .PrintedAt = Now}
        ' The preview prints what the grid currently holds, with the title, the current user's
        ' caption and the current time as header details.
        SilaGridPrint.ShowPreview(GridView1.GridControl, ReportInfo)
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
    End Sub
    Private Sub lab_mahlol_name_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lab_mahlol_name.SelectedIndexChanged
        ' The selected item's Value1 is used as the LabMahlolNo key to fill the form's controls
        ' from that row.
        OBJ.GetDataRowByTabelName("TblLabMahlol", "LabMahlolNo", lab_mahlol_name.SelectedItem.Value1, Me, False)
    End Sub
    Private Sub GridView_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            OBJ.ClearControls(Me, "CLEAR")
            ' The controls are cleared first, so a double-click with no focused row leaves an
            ' empty form.
            If GridView1.GetFocusedRowCellValue(colLabMahlolNo) = Nothing Then Exit Sub
            ' The query repeats the live-row filter, so a row deleted since the grid was loaded
            ' fills nothing.
            OBJ.GetDataRowByQuery("SELECT * FROM TblLabMahlol WHERE LabMahlolNo=" & GridView1.GetFocusedRowCellValue(colLabMahlolNo) & " AND ISNULL(Del,0)<>1", Me)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabMahlol.GridView_DoubleClick", Me, ex.Message, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' F10 and F11 both save, F12 deletes, F1 resets and F2 prints.
    ''' </summary>
    Private Sub FrmCompany_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F10 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F11 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then
            BtnDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F2 Then
            BtnPrint_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Close()
        End If
    End Sub
End Class
