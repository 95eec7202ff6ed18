' Handles the price-list form's editing: choosing a department type and then a department through
' search dialogs, clearing dependent fields when a choice changes, and refilling the exam grid
' through Fill_exam. Choices cascade: a new type clears the department and empties the grid, and a
' department change reloads the grid. A copy command duplicates the rows of an existing price list
' under a new list number. Grid and text-box handlers store amounts with "n3" formatting and
' percentages as "x %" text, capped at 100, keeping company and patient shares at a sum of 100.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors

Partial Public Class FrmPriceExam
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' With no saved list number, the department selection is cleared before the grid refills.
    ''' Clearing EiadaTypeNo and EiadaNo can also raise their own TextChanged handlers, which empty
    ''' the grid and call Fill_exam again.
    ''' </summary>
    Private Sub price_exam_name_TextChanged(sender As Object, e As EventArgs) Handles PriceExamName.TextChanged
        If OBJ.ToDec(PriceExamNo.Text) = 0 Then
            EiadaTypeNo.Text = ""
            EiadaTypeName.Text = ""
            EiadaNo.Text = ""
            EiadaName.Text = ""
        End If

        Fill_exam()
    End Sub

    ''' <summary>
    ''' The editor's delete button is marked here so that the Click handler, which fires next, does
    ''' not also open the search. It then clears the field as the Delete key would. Any other button
    ''' opens the type search, and a ReturnedNo of 0 means nothing was picked, so the fields stay
    ''' unchanged.
    ''' </summary>
    Private Sub EiadaTypeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles EiadaTypeName.ButtonClick

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaTypeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        Dim Srch As New FrmSearch
        Srch.Query = "SELECT EiadaTypeNo AS i, EiadaTypeNo AS no, EiadaTypeName AS name FROM TblEiadaType WHERE ISNULL(Del,0)<>1"
        Srch.GridView1.Columns.ColumnByName("colName").Caption = "نـوع الـقـسـم"
        Srch.ShowDialog()
        If Srch.ReturnedNo <> 0 Then
            ' Setting the type number raises EiadaTypeNo_TextChanged, which clears the department
            ' and the grid.
            EiadaTypeNo.Text = Srch.ReturnedNo
            EiadaTypeName.Text = Srch.ReturnedName
        End If

    End Sub

    Private Sub EiadaTypeName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaTypeName.KeyDown
        ' And binds tighter than Or, so this reads (Enter with empty text) or Up or Down. Each of
        ' these opens the search.
        If e.KeyCode = Keys.Enter And EiadaTypeName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Backspace and Delete clear both name and number only when the name is not freely
            ' typed. In Standard style the key edits the text normally.
            If EiadaTypeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                EiadaTypeName.Text = ""
                EiadaTypeNo.Text = ""
            End If


        End If
    End Sub
    Private Sub EiadaTypeName_Click(sender As Object, e As EventArgs) Handles EiadaTypeName.Click
        ' This returns when the click comes from the delete button already handled in ButtonClick,
        ' so the search does not open after a clear.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If
        If EiadaTypeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' A department belongs to a type, so any type change drops the chosen department and unbinds
    ''' the grid until a new department is loaded.
    ''' </summary>
    Private Sub EiadaTypeNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaTypeNo.TextChanged
        EiadaNo.Text = ""
        EiadaName.Text = ""
        Me.GridControl1.DataSource = Nothing
    End Sub

    Private Sub EiadaName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles EiadaName.ButtonClick

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        ' Without a type there is nothing to filter by, so no department search is offered.
        If OBJ.ToDec(EiadaTypeNo.Text) = 0 Then
            Exit Sub
        End If

        Dim Srch As New FrmSearch
        ' The search lists only undeleted departments of the chosen type.
        Srch.Query = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada WHERE ISNULL(Del,0)<>1 " & _
                    "AND EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text)
        Srch.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـقـسـم"
        Srch.ShowDialog()
        If Srch.ReturnedNo <> 0 Then
            EiadaNo.Text = Srch.ReturnedNo
            EiadaName.Text = Srch.ReturnedName
        End If

    End Sub

    Private Sub EiadaName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaName.KeyDown
        If e.KeyCode = Keys.Enter And EiadaName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If EiadaName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                EiadaName.Text = ""
                EiadaNo.Text = ""
            End If
        End If
    End Sub

    Private Sub EiadaName_Click(sender As Object, e As EventArgs) Handles EiadaName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If
        If EiadaName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            EiadaName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Each department change, including clearing it, reloads the exam grid.
    ''' </summary>
    Private Sub EiadaNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaNo.TextChanged

        Fill_exam()


    End Sub

    Private Sub btn_allow_edit_Click(sender As Object, e As EventArgs) Handles btn_allow_edit.Click
        ' This toggles between the locked name (DisableTextEditor, as the form opens and as a saved list
        ' leaves it) and Standard, where a new list's name is typed. Any other style is left as it is.
        If Me.PriceExamName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor Then
            Me.PriceExamName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
            Me.PriceExamName.Select()
        ElseIf Me.PriceExamName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            Me.PriceExamName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        End If
    End Sub

    Private Sub btn_copy_price_Click(sender As Object, e As EventArgs) Handles btn_copy_price.Click
        ' When Group_1 is shown, an insurance company must be chosen before copying.
        If Group_1.Visible And OBJ.ToDec(Me.ComNo.Text) = 0 Then
            XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار شـركة التـأمـيـن أولاً", "النـسـخ", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Exit Sub
        End If

        Dim Srch As New FrmSearchPrice()
        Srch.Group_1.Visible = Group_1.Visible
        Srch.ShowDialog()
        ' A PriceExamNo of 0 means the search dialog was closed without choosing a list.
        If OBJ.ToDec(Srch.PriceExamNo) <> 0 Then
            ' This loads the chosen list's undeleted rows whose department is also undeleted. The
            ' constant exam_ok=1 column marks each copied row as already confirmed.
            Dim qs As String = "SELECT a.ItemID, b.ItemName AS ItemName, a.EiadaNo, a.ExamNo, c.EiadaName, a.ItemSar, a.DocNisba, " & _
                               "a.ComNisba, a.SickNisba, a.ExamCount, a.ExamMelsavel, a.PriceExamNo, exam_ok=1 " & _
                               "FROM TblPriceExam a JOIN TblItem b ON a.ItemID=b.ItemID " & _
                               "JOIN TblEiada c ON a.EiadaNo =c.EiadaNo " & _
                         "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(c.Del,0)<>1" & _
                               " AND PriceExamNo=" & OBJ.ToDec(Srch.PriceExamNo) & " "
            Dim dt As DataTable = OBJ.GetDataTable(qs)
            If IsNothing(dt) OrElse dt.Rows.Count = 0 Then
                XtraMessageBox.Show("عـذراً... لا توجـد بـيـانـات لقـائـمـة الأسـعـار الـمـختـارة", "النـسـخ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                ' Any answer other than No, including closing the box, goes on with the copy.
                If XtraMessageBox.Show("هل تريد تأكـيـد نـسـخ هـذه الـخـدمـات مـن الـقـائـمـة الـسـعـريـة ؟", "تأكيد الـنـسـخ",
                                       MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.No Then
                    ' The new list takes the old name plus a copy suffix with an empty number.
                    ' price_exam_name_KeyDown is then relied on to put a number into PriceExamNo.
                    ' If the number is still 0 afterwards, the copy stops before anything is
                    ' written.
                    Me.PriceExamName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
                    Me.PriceExamName.Text = Srch.PriceExamName & " - نسخة"
                    Me.PriceExamNo.Text = ""
                    Me.price_exam_name_KeyDown(Nothing, Nothing)
                    If OBJ.ToDec(Me.PriceExamNo.Text) = 0 Then
                        XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار قـائـمـة الأسـعار أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    ' Every copied row is re-pointed at the new list number. Without this the
                    ' insert would duplicate rows under the source list.
                    For r As Integer = 0 To dt.Rows.Count - 1
                        dt.Rows(r)("PriceExamNo") = OBJ.ToDec(Me.PriceExamNo.Text)
                    Next

                    ' The TOP(0) query supplies only the table's column layout for the insert. A
                    ' non-empty ERR is treated as failure, and no message is shown on success.
                    ERR = OBJ.AddNewRowByDataTable("SELECT TOP(0) * FROM TblPriceExam", dt)
                    If ERR <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmPriceExam.btn_copy_price_Click", Me, MessageBoxIcon.Warning)
                    End If
                End If

            End If

        End If

    End Sub

    Private Sub Ch_show_all_exam_CheckedChanged(sender As Object, e As EventArgs) Handles Ch_show_all_exam.CheckedChanged
        ' Tag works as a reentrancy guard. If Fill_exam changes the checkbox again, the nested
        ' event exits at once instead of reloading recursively. The Tag is reset afterwards so the
        ' next user click is handled.
        If Ch_show_all_exam.Tag = "Locked" Then Exit Sub
        Ch_show_all_exam.Tag = "Locked"
        Fill_exam()
        Ch_show_all_exam.Tag = ""
    End Sub

    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        If e.KeyCode = Keys.Delete Then
            ' The focused row is removed from the grid. AcceptChanges then drops it from MyDt
            ' entirely rather than leaving it marked as Deleted.
            Me.GridView1.DeleteRow(Me.GridView1.FocusedRowHandle)
            MyDt.AcceptChanges()
        End If
    End Sub


    ''' <summary>
    ''' This normalizes the focused row's cell in the column just left. Amount columns are rewritten
    ''' with "n3" formatting. A percentage cell that already contains " %" is treated as done.
    ''' Otherwise the value is capped at 100 and stored as "x %". Company and patient shares keep a
    ''' sum of 100: typing 30 in the company column gives "30 %" and a patient share of "70 %".
    ''' Errors are swallowed silently.
    ''' </summary>
    Private Sub GridView1_FocusedColumnChanged(sender As Object, e As FocusedColumnChangedEventArgs) Handles GridView1.FocusedColumnChanged
        Try
            If IsNothing(e.PrevFocusedColumn) Then Exit Sub
            If e.PrevFocusedColumn.Name = "G_itm_sar_pay" Then
                Dim Val As New Object
                Val = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(G_itm_sar_pay), "n3")
                GridView1.SetFocusedRowCellValue(G_itm_sar_pay, Val)
            ElseIf e.PrevFocusedColumn.Name = "G_com_nisba" Then
                If GridView1.GetFocusedRowCellDisplayText(G_com_nisba).ToString.Contains(" %") Then Exit Sub
                Dim com_nsb As String = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(G_com_nisba)).ToString.Split("%")(0)
                ' com_nsb is a String, so this comparison and the subtraction below rely on
                ' implicit numeric conversion.
                If com_nsb > 100 Then com_nsb = 100
                Dim sick_nsb As Double = 100 - com_nsb
                GridView1.SetFocusedRowCellValue(G_com_nisba, com_nsb & " %")
                GridView1.SetFocusedRowCellValue(G_sick_nisba, sick_nsb & " %")
            ElseIf e.PrevFocusedColumn.Name = "G_doc_nisba" Then
                If GridView1.GetFocusedRowCellDisplayText(G_doc_nisba).ToString.Contains(" %") Then Exit Sub
                Dim doc_nsb As String = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(G_doc_nisba)).ToString.Split("%")(0)
                If doc_nsb > 100 Then doc_nsb = 100
                GridView1.SetFocusedRowCellValue(G_doc_nisba, doc_nsb & " %")
            ElseIf e.PrevFocusedColumn.Name = "G_sick_nisba" Then
                If GridView1.GetFocusedRowCellDisplayText(G_sick_nisba).ToString.Contains(" %") Then Exit Sub
                Dim sck_nsb As String = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(G_sick_nisba)).ToString.Split("%")(0)
                If sck_nsb > 100 Then sck_nsb = 100
                Dim Com_nisba As Double = 100 - sck_nsb
                GridView1.SetFocusedRowCellValue(G_sick_nisba, sck_nsb & " %")
                GridView1.SetFocusedRowCellValue(G_com_nisba, Com_nisba & " %")
            ElseIf e.PrevFocusedColumn.Name = "G_exam_melsavel" Then
                Dim Val As New Object
                Val = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(G_exam_melsavel), "n3")

                GridView1.SetFocusedRowCellValue(G_exam_melsavel, Val)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub GridView1_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        Try
            ' Rows with no exam number, or a negative handle such as a new-item row, are left
            ' untouched. Only the row being left is normalized.
            If GridView1.RowCount = 0 Then Exit Sub
            If e.PrevFocusedRowHandle < 0 Or OBJ.ToDec(GridView1.GetRowCellDisplayText(e.PrevFocusedRowHandle, G_exam_no)) = 0 Then Exit Sub
            Dim Itm_sar_pay As New Object
            Dim exam_rase As New Object


            ' Both amount columns of the row being left are rewritten with "n3" formatting,
            ' whichever column is focused.
            Itm_sar_pay = OBJ.ToDec(GridView1.GetRowCellDisplayText(e.PrevFocusedRowHandle, G_itm_sar_pay), "n3")
            exam_rase = OBJ.ToDec(GridView1.GetRowCellDisplayText(e.PrevFocusedRowHandle, G_exam_melsavel), "n3")

            GridView1.SetRowCellValue(e.PrevFocusedRowHandle, G_itm_sar_pay, Itm_sar_pay)
            GridView1.SetRowCellValue(e.PrevFocusedRowHandle, G_exam_melsavel, exam_rase)

            Dim doc_nsb As New Object
            Dim sck_nsb As New Object
            Dim Com_nisba As New Object

            doc_nsb = OBJ.ToDec(0, "n3")
            sck_nsb = OBJ.ToDec(0, "n3")
            Com_nisba = OBJ.ToDec(0, "n3")

            ' The percentage to recompute depends on the column focused now. Leaving a row whose
            ' company share is "40 %" while the company column is focused rewrites it as "40 %"
            ' and sets the patient share to "60 %".
            If GridView1.FocusedColumn.Name = "G_doc_nisba" Then
                doc_nsb = OBJ.ToDec(GridView1.GetRowCellDisplayText(e.PrevFocusedRowHandle, G_doc_nisba).ToString.Split("%")(0))
                If doc_nsb > 100 Then doc_nsb = 100
                GridView1.SetRowCellValue(e.PrevFocusedRowHandle, G_doc_nisba, doc_nsb & " %")
            ElseIf GridView1.FocusedColumn.Name = "G_com_nisba" Then
                Com_nisba = OBJ.ToDec(GridView1.GetRowCellDisplayText(e.PrevFocusedRowHandle, G_com_nisba).ToString.Split("%")(0))
                If Com_nisba > 100 Then Com_nisba = 100
                sck_nsb = 100 - Com_nisba
                GridView1.SetRowCellValue(e.PrevFocusedRowHandle, G_com_nisba, Com_nisba & " %")
                GridView1.SetRowCellValue(e.PrevFocusedRowHandle, G_sick_nisba, sck_nsb & " %")
            ElseIf GridView1.FocusedColumn.Name = "G_sick_nisba" Then
                sck_nsb = OBJ.ToDec(GridView1.GetRowCellDisplayText(e.PrevFocusedRowHandle, G_sick_nisba).ToString.Split("%")(0))
                If sck_nsb > 100 Then sck_nsb = 100
                Com_nisba = 100 - sck_nsb
                GridView1.SetRowCellValue(e.PrevFocusedRowHandle, G_sick_nisba, sck_nsb & " %")
                GridView1.SetRowCellValue(e.PrevFocusedRowHandle, G_com_nisba, Com_nisba & " %")
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub GridView1_RowStyle(sender As Object, e As RowStyleEventArgs) Handles GridView1.RowStyle
        If GridView1.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub
        ' Rows whose exam_ok is empty or 0 get a semi-transparent light coral gradient color.
        ' Copied rows carry exam_ok=1 and are not tinted.
        If IsDBNull(GridView1.GetRowCellDisplayText(e.RowHandle, G_exam_ok)) OrElse OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, G_exam_ok)) = 0 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightCoral)
        Else
            ' For confirmed rows, the second gradient color equals the background, so no tint
            ' shows.
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If

    End Sub

    Private Sub alnisba_nisba_Enter(sender As Object, e As EventArgs) Handles txt_doc_nisba.Enter, alnisba.Enter, txt_khedma_nisba.Enter
        ' Selecting all text on entry lets the next keystroke replace the whole value.
        Dim txt As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        txt.SelectAll()
    End Sub

    Private Sub txt_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txt_doc_nisba.KeyPress, alnisba.KeyPress, txt_khedma_nisba.KeyPress
        Dim txt As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)

        OBJ.AllowDicemal(txt, e, 3)

    End Sub

    Private Sub alnisba_TextChanged(sender As Object, e As EventArgs) Handles txt_doc_nisba.TextChanged, alnisba.TextChanged, txt_khedma_nisba.TextChanged
        Dim txt As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        ' Text that already contains " %" is left alone. This also stops the re-entry caused by
        ' the assignment below.
        If txt.Text = "" Or txt.Text.Contains(" %") Then Exit Sub
        Dim nisba As New Object
        nisba = OBJ.ToDec(txt.Text.Split("%")(0))
        txt.Text = nisba & " %"
        ' The caret goes before the " %" suffix, so typing "5" shows "5 %" and the next digit
        ' lands before the suffix.
        txt.SelectionStart = txt.Text.Length - 2

    End Sub

    Private Sub alnisba_KeyDown(sender As Object, e As KeyEventArgs) Handles alnisba.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' The company share is applied only while Group_1 is shown. The value is clamped to
            ' 0..100 and written to every row. Entering 80 sets each row's company share to "80 %"
            ' and its patient share to "20 %".
            If Group_1.Visible Then
                If OBJ.ToDec(alnisba.Text) > 100 Then alnisba.Text = "100"
                If OBJ.ToDec(alnisba.Text) < 0 Then alnisba.Text = "0"
                For i As Integer = 0 To GridView1.RowCount - 1
                    GridView1.SetRowCellValue(i, G_com_nisba, OBJ.ToDec(alnisba.Text) & " %")
                    If Group_1.Visible Then GridView1.SetRowCellValue(i, G_sick_nisba, (100 - OBJ.ToDec(alnisba.Text)) & " %")

                Next
            End If

        End If
    End Sub

    Private Sub doc_nisba_KeyDown(sender As Object, e As KeyEventArgs) Handles txt_doc_nisba.KeyDown
        ' On Enter the doctor share is clamped to 0..100 and copied to every row. Unlike the
        ' company share, it changes no other column and does not depend on Group_1.
        If e.KeyCode = Keys.Enter Then
            If OBJ.ToDec(txt_doc_nisba.Text) > 100 Then txt_doc_nisba.Text = "100"
            If OBJ.ToDec(txt_doc_nisba.Text) < 0 Then txt_doc_nisba.Text = "0"
            For i As Integer = 0 To GridView1.RowCount - 1
                GridView1.SetRowCellValue(i, G_doc_nisba, OBJ.ToDec(txt_doc_nisba.Text) & " %")
            Next
        End If
    End Sub
End Class
