''' <summary>
''' A card form that attaches a patient's insurance to a row in TblSick: it loads that row by
''' SickNo, lets the user pick an insurer, then a company under it, then a price list under that
''' company, and writes the form back. Each pick is made through a FrmSearch dialog whose query is
''' narrowed by the level above, and TextChanged handlers clear every lower level whenever a higher
''' one changes. Save and Delete both update the same patient row and differ only in which of the
''' private/company checkboxes they set. Save and Delete close the form, and each then logs a
''' history entry.
''' </summary>
Public Class FrmCompanyCard
    Private Sub FrmCompanyCard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            ' A non-zero SickNo already on the form loads that patient through the Enter-key path,
            ' because the Nothing argument satisfies its IsNothing(e) test; otherwise the form
            ' starts blank. Any exception here is swallowed, so the form still opens.
            If OBJ.ToDec(SickNo.Text) <> 0 Then
                SickNo_KeyDown(Nothing, Nothing)
            Else
                BtnNew_Click(Nothing, Nothing)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' The checks run in a fixed order and stop at the first failure, so only one warning is
        ' shown per attempt. An empty insurer name skips all of them and shows the general
        ' warning.
        If com_tamen_name.Text.Trim <> "" Then
            If card_type.Text.Trim = "" Then
                DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... يجب إختيار صـلة الـقرابة أولاً", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                Exit Sub
            End If
            If sick_com_id.Text.Trim = "" Then
                DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... يجب إدخـال رقم البـطاقة أولاً", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                Exit Sub
            End If
            If emp_id.Text.Trim = "" Then
                DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... يجب إدخـال الرقم الوظيفي أولاً", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                Exit Sub
            End If
            If Val(ComNo.Text) = 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... يجب إختيار الشـركة المؤمنة أولاً", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                Exit Sub
            End If
            If Val(PriceExamNo.Text) = 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... يجب إختيار القائمة السعرية أولاً", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                Exit Sub
            End If

        Else
            DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... يـرجى التـأكد من إدخال كافة البيـانات ", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' A blank maximum field is filled with zero in the "n3" format before saving.
        If max_melsavel.Text = "" Then max_melsavel.Text = OBJ.ToDec(0, "n3")

        ' The flags are set before the update so that the row write captures the company card as
        ' the active choice. Delete sets the opposite pair.
        ch_private.Checked = False
        ch_company.Checked = True
        ' The update targets only a non-deleted row with this SickNo. Any non-empty returned
        ' string counts as failure and leaves the form open, so the user can re-read the record.
        ERR = OBJ.UpdateRowByQuery("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text) & " AND ISNULL(Del,0)<>1", Me)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmCompanyCard.BtnSave_Click", Me, Windows.Forms.MessageBoxIcon.Warning)
            Exit Sub
        End If
        Me.Close()
        SetUserHistory(0, OBJ.ToDec(SickNo.Text), "حفظ بطاقة تأمين مريض", "حفظ بطاقة تأمين للمريض رقم [ " & OBJ.ToDec(SickNo.Text) & " ]  عند الساعة: " & Now & " ")
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' Any result other than No proceeds. No is the default button, so a plain Enter cancels.
        If DevExpress.XtraEditors.XtraMessageBox.Show("هل تريد تأكـيــد الـحـذف ؟", "تأكيد الـحـذف", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Warning, Windows.Forms.MessageBoxDefaultButton.Button2) <> DialogResult.No Then
            ' Deleting removes no row: it marks the patient private, clears the company flag, and
            ' writes the same row back.
            ch_private.Checked = True
            ch_company.Checked = False
            ERR = OBJ.UpdateRowByQuery("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text) & " AND ISNULL(Del,0)<>1", Me)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmCompanyCard.BtnDelete_Click", Me, Windows.Forms.MessageBoxIcon.Warning)
                Exit Sub
            End If
            Me.Close()
            SetUserHistory(0, OBJ.ToDec(SickNo.Text), "حذف بطاقة تأمين مريض", "حذف بطاقة تأمين للمريض رقم [ " & OBJ.ToDec(SickNo.Text) & " ]  عند الساعة: " & Now & " ")
        End If
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        OBJ.ClearControls(Me, "CLEAR")
    End Sub

    Private Sub com_tamen_name_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles com_tamen_name.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ' The delete button is routed into the KeyDown handler as a Delete key, so clearing
            ' follows the same rules as the keyboard. The mark lets the Click handler ignore the
            ' click that follows.
            com_tamen_name_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim Frm As New FrmSearch
        ' Distinct insurer names are listed with i and no fixed at 0, so only ReturnedName carries
        ' the choice.
        Frm.Query = "SELECT DISTINCT i=0, no=0, ComTamenName AS name FROM TblCompany WHERE ISNULL(Del,0)<>1"
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "شـركة التأمين"
        Frm.ShowDialog()
        If Frm.ReturnedName <> "" Then
            com_tamen_name.Text = Frm.ReturnedName
        End If
    End Sub

    Private Sub com_tamen_name_KeyDown(sender As Object, e As KeyEventArgs) Handles com_tamen_name.KeyDown
        ' And binds tighter than Or, so this reads as (Enter with an empty box) or Up or Down; Up
        ' or Down always open the search.
        If e.KeyCode = Keys.Enter And com_tamen_name.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            com_tamen_name_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso com_tamen_name.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            com_tamen_name.Text = ""
        End If
    End Sub

    Private Sub com_tamen_name_Click(sender As Object, e As EventArgs) Handles com_tamen_name.Click
        ' This swallows the Click raised by a delete-button press, so clearing the field does not
        ' immediately open the search dialog.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If com_tamen_name.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            com_tamen_name_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub com_tamen_name_TextChanged(sender As Object, e As EventArgs) Handles com_tamen_name.TextChanged
        ' A new insurer voids the chosen company and price list. Clearing ComNo also fires
        ' com_no_TextChanged, which clears the price list a second time.
        ComNo.Text = ""
        ComName.Text = ""
        PriceExamNo.Text = ""
        PriceExamName.Text = ""
    End Sub

    Private Sub com_name_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ComName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            com_name_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' No search opens until an insurer name is set, because companies are filtered by that
        ' name.
        If com_tamen_name.Text.Trim <> "" Then
            Dim Frm As New FrmSearch
            ' Single quotes are doubled and the N prefix keeps Arabic names intact. For example, a
            ' name with one apostrophe becomes two apostrophes inside the literal.
            Frm.Query = "SELECT ComNo AS i, ComNo AS no, ComName AS name FROM TblCompany WHERE ISNULL(Del,0)<>1 AND ComTamenName=N'" & com_tamen_name.Text.Replace("'", "''") & "'"
            Frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الشركة المؤمنة"
            Frm.ShowDialog()
            If Frm.ReturnedNo <> 0 Then
                ' ComNo is set before ComName because changing ComNo clears the price list, which
                ' must not survive a company change.
                ComNo.Text = Frm.ReturnedNo
                ComName.Text = Frm.ReturnedName
            End If
        End If
    End Sub

    Private Sub com_name_KeyDown(sender As Object, e As KeyEventArgs) Handles ComName.KeyDown
        If e.KeyCode = Keys.Enter And ComName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            com_name_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso ComName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ' The name and the number are cleared together, so Save's Val(ComNo) check rejects a
            ' half-cleared company.
            ComName.Text = ""
            ComNo.Text = ""
        End If
    End Sub

    Private Sub com_name_Click(sender As Object, e As EventArgs) Handles ComName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If ComName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            com_name_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub com_no_TextChanged(sender As Object, e As EventArgs) Handles ComNo.TextChanged
        PriceExamNo.Text = ""
        PriceExamName.Text = ""
    End Sub

    Private Sub price_exam_name_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PriceExamName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            price_exam_name_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' Price lists belong to a company, so nothing opens until ComNo holds a non-zero number,
        ' which is then placed directly in the filter.
        If OBJ.ToDec(ComNo.Text) <> 0 Then
            Dim Frm As New FrmSearch
            Frm.Query = "SELECT PriceExamNo AS i, PriceExamNo AS no, PriceExamName AS name FROM TblPriceExamNo WHERE ISNULL(Del,0)<>1 AND ComNo=" & OBJ.ToDec(ComNo.Text)
            Frm.GridView1.Columns.ColumnByName("colName").Caption = "الـقـائـمـة السعـريـة"
            Frm.ShowDialog()
            If Frm.ReturnedNo <> 0 Then
                PriceExamNo.Text = Frm.ReturnedNo
                PriceExamName.Text = Frm.ReturnedName
            End If
        End If
    End Sub

    Private Sub price_exam_name_KeyDown(sender As Object, e As KeyEventArgs) Handles PriceExamName.KeyDown
        If e.KeyCode = Keys.Enter And PriceExamName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            price_exam_name_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso PriceExamName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            PriceExamName.Text = ""
            PriceExamNo.Text = ""
        End If
    End Sub

    Private Sub price_exam_name_Click(sender As Object, e As EventArgs) Handles PriceExamName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If PriceExamName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            price_exam_name_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub SickNo_KeyDown(sender As Object, e As KeyEventArgs) Handles SickNo.KeyDown
        Try
            If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
                ' The number is captured before BtnNew clears the form, which also empties SickNo.
                ' For example, typing 15 and Enter clears the form, then queries a.SickNo=15; an
                ' entry of 0 leaves the form blank.
                Dim Z As Object = OBJ.ToDec(SickNo.Text)
                BtnNew_Click(Nothing, Nothing)
                If OBJ.ToDec(Z) = 0 Then Exit Sub

                ' The insurer, company and price-list names come from subqueries that skip deleted
                ' rows. A deleted company therefore returns NULL names while ComNo stays set.
                ' Columns run insurer, company, price list, the same order in which the
                ' TextChanged handlers clear downstream fields.
                Dim Query As String = "SELECT SickNo, SickName, CardType, SickComID, EmpID, MaxMelsavel, " &
                    "(SELECT TOP(1) ComTamenName FROM TblCompany where ComNo=a.ComNo AND ISNULL(Del,0)<>1) AS ComTamenName, ComNo, " &
                    "(SELECT TOP(1) ComName FROM TblCompany where ComNo=a.ComNo AND ISNULL(Del,0)<>1) AS ComName, " &
                    "PriceExamNo, " &
                    "(SELECT TOP(1) PriceExamName AS name FROM TblPriceExamNo WHERE PriceExamNo=a.PriceExamNo AND ComNo=a.ComNo AND ISNULL(Del,0)<>1) AS PriceExamName " &
                    "FROM TblSick a WHERE a.SickNo =" & Z & " AND ISNULL(a.Del,0)<>1"
                OBJ.GetDataRowByQuery(Query, Me)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmCompanyCard.SickNo_KeyDown", Me, ex.Message, Windows.Forms.MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub SickNo_DoubleClick(sender As Object, e As EventArgs) Handles SickNo.DoubleClick
        ' A zero result, such as an empty entry, ends the lookup with no message.
        Dim Z As Object = OBJ.ToDec(DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال رقـم مـلـف الحـالة...", "الـبـحـث عـن مـلـف", ""))
        If Z = 0 Then Exit Sub
        ' Existence is checked first so a wrong number gives a warning instead of a blank form. A
        ' valid number is placed in SickNo and loaded through the shared Enter path.
        If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(Z) & " AND ISNULL(Del,0)<>1") Then
            SickNo.Text = Z
            SickNo_KeyDown(Nothing, Nothing)
        Else
            DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub max_melsavel_Leave(sender As Object, e As EventArgs) Handles max_melsavel.Leave
        ' A blank value becomes zero first, so the reformat below always receives a number. The
        ' value is then rewritten with the "n3" format string, the standard three-decimal numeric
        ' format.
        If max_melsavel.Text.Trim = "" Then max_melsavel.Text = OBJ.ToDec(0, "n3")
        max_melsavel.Text = OBJ.ToDec(max_melsavel.Text, "n3")
    End Sub

    Private Sub FrmCompanyCard_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' F10 saves and F1 clears through the same handlers as the buttons.
        If e.KeyCode = Keys.F10 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Me.Close()
        End If
    End Sub
End Class
