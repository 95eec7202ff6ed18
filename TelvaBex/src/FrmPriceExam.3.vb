' Maintains a price list's service prices per department: the user picks an insurance group, then
' a company under it, then a price list, and edits the rows held in MyDt and shown in GridView1.
' The pickers cascade, since a new group text clears the company and list fields and a new company
' number clears the list, so a list is only ever chosen under the current company. When Group_1 is
' hidden, the form works with lists that have no company and skips the company checks. Save,
' delete and list edits re-check that the list is still live, write through OBJ, log through
' SetUserHistory, and save and delete reload the grid through Fill_exam.
Imports DevExpress.XtraEditors

Partial Public Class FrmPriceExam
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' An empty grid means there is nothing to save, so the handler leaves without a message.
        If GridView1.RowCount = 0 Then Exit Sub

        ' Both the list and the department must be chosen; any text that ToDec reads as 0 counts
        ' as not chosen.
        If OBJ.ToDec(PriceExamNo.Text) = 0 Then XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار قـائـمـة الأسـعار أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
        If OBJ.ToDec(EiadaNo.Text) = 0 Then XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار الـقـسـم أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
        Dim MyIsEmpty = False
        ' Rates may be stored with a percent sign, so each value is split at "%" first: "15%"
        ' gives "15" and reads as 15. In company mode, the first row whose two rates are both 0
        ' stops the scan and blocks the save.
        For i = 0 To MyDt.Rows.Count - 1
            Dim MyComNisba = OBJ.ToDec(MyDt.Rows(i).Item("ComNisba").ToString.Split("%")(0))
            Dim MySickNisba = OBJ.ToDec(MyDt.Rows(i).Item("SickNisba").ToString.Split("%")(0))
            If Group_1.Visible AndAlso MyComNisba = 0 AndAlso MySickNisba = 0 Then
                MyIsEmpty = True
                Exit For
            End If
        Next
        If MyIsEmpty = True Then XtraMessageBox.Show("الـرجـاء التـأكـد مـن صـحـة الـبـيـانـات الـمـدخـلة أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub

        ' The list is re-checked at save time; a row whose Del is 1 counts as gone, while a NULL
        ' Del counts as live.
        If OBJ.CheckRecordExsist("SELECT PriceExamNo FROM TblPriceExamNo WHERE PriceExamNo=" & OBJ.ToDec(PriceExamNo.Text) & " AND ISNULL(Del,0)<>1") = False Then XtraMessageBox.Show("عـذراً هـذه الـقـائـمـة الـسـعـريـة غـيـر مـوجـودة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub

        ' The write is scoped by the list number plus a department clause and is given GridView1
        ' as its source; an empty returned string is taken as success.
        ERR = OBJ.AddNewRowByDelete("TblPriceExam", "PriceExamNo", OBJ.ToDec(PriceExamNo.Text), " AND EiadaNo=" & OBJ.ToDec(EiadaNo.Text) & "", Me, False, True, GridView1)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmPriceExam.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
        Else
            Dim MyString3 As String = "حفظ أسعار خدمات مستشفى لقائمة [ " & PriceExamName.Text.Trim & " ] والقسم [ " & EiadaName.Text.Trim & " ]  عند الساعة: " & Now & " "
            SetUserHistory(Nothing, OBJ.ToDec(PriceExamNo.Text), "حفظ أسعار خدمات مستشفى", MyString3)
        End If

        ' The grid is reloaded on both success and failure, so it shows what the database now
        ' holds.
        Fill_exam()
    End Sub
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If GridView1.RowCount = 0 Then Exit Sub

        ' Same preconditions as saving: a list and a department must be chosen.
        If OBJ.ToDec(PriceExamNo.Text) = 0 Then XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار قـائـمـة الأسـعار أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
        If OBJ.ToDec(EiadaNo.Text) = 0 Then XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار الـقـسـم أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub

        ' A list already marked Del=1 cannot have its services deleted.
        If OBJ.CheckRecordExsist("SELECT PriceExamNo FROM TblPriceExamNo WHERE PriceExamNo=" & OBJ.ToDec(PriceExamNo.Text) & " AND ISNULL(Del,0)<>1") = False Then XtraMessageBox.Show("عـذراً هـذه الـقـائـمـة الـسـعـريـة غـيـر مـوجـودة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub

        ' Button2 (No) is the default, so pressing Enter on the prompt does not delete.
        Dim EditRec1 = XtraMessageBox.Show("هل تريد تأكـيـد حـذف هـذه الـخـدمـات مـن الـقـائـمـة الـسـعـريـة ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
        If EditRec1 = vbNo Then Exit Sub

        ' This is a soft delete of every row for this list and department, not only the selected
        ' row; the rows stay in the table with Del=1 and the user, date and time stamps.
        Dim StrTbl1 As String = "UPDATE TblPriceExam SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE PriceExamNo=" & OBJ.ToDec(PriceExamNo.Text) & " AND EiadaNo=" & OBJ.ToDec(EiadaNo.Text)
        ERR = OBJ.SqlCommand(StrTbl1, False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmPriceExam.BtnDelete_Click", Me, MessageBoxIcon.Exclamation)
        Else
            Dim MyString3 As String = "حذف أسعار خدمات مستشفى لقائمة [ " & PriceExamName.Text.Trim & " ] والقسم [ " & EiadaName.Text.Trim & " ]  عند الساعة: " & Now & " "
            SetUserHistory(Nothing, OBJ.ToDec(PriceExamNo.Text), "حذف أسعار خدمات مستشفى", MyString3)
        End If

        Fill_exam()
    End Sub
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ' New clears the form's controls through the shared "CLEAR" routine.
        OBJ.ClearControls(Me, "CLEAR")

    End Sub
    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim ActiveFilters As New VelratoReportFrameInfo With {
            .Title = SilaGridPrint.TitleFromCaption(Me.Text),
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }

        ' A filter line is printed only when its number is non-zero and its name is non-empty; for
        ' example, department number 4 with an empty name adds no line.
        If OBJ.ToDec(EiadaTypeNo.Text) <> 0 AndAlso EiadaTypeName.Text.Trim.Length > 0 Then
            ActiveFilters.FilterLines.Add("نوع القسم: " & EiadaTypeName.Text.Trim)
        End If
        If OBJ.ToDec(EiadaNo.Text) <> 0 AndAlso EiadaName.Text.Trim.Length > 0 Then
            ActiveFilters.FilterLines.Add("القسم: " & EiadaName.Text.Trim)
        End If
        If OBJ.ToDec(PriceExamNo.Text) <> 0 AndAlso PriceExamName.Text.Trim.Length > 0 Then
            ActiveFilters.FilterLines.Add("قائمة الأسعار: " & PriceExamName.Text.Trim)
        End If

        SilaGridPrint.ShowPreview(GridView1.GridControl, ActiveFilters)
        ' The print is logged after the preview call returns.
        Dim MyString3 As String = "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " "
        SetUserHistory(Nothing, Nothing, "طباعة تقرير", MyString3)
    End Sub

    Private Sub com_tamen_name_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles com_tamen_name.ButtonClick
        ' The delete button is marked before it is handled, so the Click event that follows is
        ' consumed and does not reopen the search; it is then handled like the Delete key.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            com_tamen_name_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim frmSecRor As New FrmSearch
        ' Only distinct group names matter here, so every row carries i=0 and no=0 and only
        ' ReturnedName is used.
        frmSecRor.Query = "SELECT DISTINCT i=0, no=0, ComTamenName AS name FROM TblCompany WHERE ISNULL(Del,0)<>1"
        frmSecRor.GridView1.Columns.ColumnByName("colName").Caption = "شـركة التأمين"
        frmSecRor.ShowDialog()
        ' An empty ReturnedName, when nothing is picked, leaves the current text unchanged.
        If frmSecRor.ReturnedName <> "" Then com_tamen_name.Text = frmSecRor.ReturnedName
    End Sub
    Private Sub com_tamen_name_KeyDown(sender As Object, e As KeyEventArgs) Handles com_tamen_name.KeyDown
        ' Enter on an empty field, Up or Down opens the search; Back or Delete clears the text
        ' only when the editor is not in Standard typing mode.
        If ((e.KeyCode = Keys.Enter) And com_tamen_name.Text.Trim = "") Or (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then
            com_tamen_name_ButtonClick(Nothing, Nothing)
        ElseIf ((e.KeyCode = Keys.Back) Or (e.KeyCode = Keys.Delete)) AndAlso com_tamen_name.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            com_tamen_name.Text = ""
        End If
    End Sub
    Private Sub com_tamen_name_Click(sender As Object, e As EventArgs) Handles com_tamen_name.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If com_tamen_name.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then com_tamen_name_ButtonClick(Nothing, Nothing)
    End Sub
    Private Sub com_tamen_name_TextChanged(sender As Object, e As EventArgs) Handles com_tamen_name.TextChanged
        ' A new group invalidates the chosen company and price list.
        ComNo.Text = "" : ComName.Text = ""
        PriceExamNo.Text = "" : PriceExamName.Text = ""
    End Sub

    Private Sub com_name_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ComName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            com_name_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' Companies are listed only inside a chosen group.
        If com_tamen_name.Text.Trim = "" Then Exit Sub
        Dim frmSecRor As New FrmSearch
        ' Single quotes are doubled so the group name stays inside the N'' literal.
        frmSecRor.Query = "SELECT ComNo AS i, ComNo AS no, ComName AS name FROM TblCompany WHERE ISNULL(Del,0)<>1 AND ComTamenName=N'" & com_tamen_name.Text.Replace("'", "''") & "'"
        frmSecRor.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الشركة المؤمنة"
        frmSecRor.ShowDialog()
        ' A ReturnedNo of 0 means nothing was picked, so both fields keep their values.
        If frmSecRor.ReturnedNo <> 0 Then
            ComNo.Text = frmSecRor.ReturnedNo
            ComName.Text = frmSecRor.ReturnedName
        End If
    End Sub
    Private Sub com_name_KeyDown(sender As Object, e As KeyEventArgs) Handles ComName.KeyDown
        If ((e.KeyCode = Keys.Enter) And ComName.Text.Trim = "") Or (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then
            com_name_ButtonClick(Nothing, Nothing)
        ElseIf ((e.KeyCode = Keys.Back) Or (e.KeyCode = Keys.Delete)) AndAlso ComName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ' Name and number are cleared together so no stale company number survives.
            ComName.Text = "" : ComNo.Text = ""
        End If
    End Sub
    Private Sub com_name_Click(sender As Object, e As EventArgs) Handles ComName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If ComName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then com_name_ButtonClick(Nothing, Nothing)
    End Sub
    Private Sub com_no_TextChanged(sender As Object, e As EventArgs) Handles ComNo.TextChanged
        ' A list belongs to a company, so a change of company number drops the chosen list.
        PriceExamNo.Text = "" : PriceExamName.Text = ""
    End Sub

    Private Sub price_exam_name_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PriceExamName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            price_exam_name_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' In company mode, lists can be searched only after a company is chosen.
        If Group_1.Visible And OBJ.ToDec(ComNo.Text) = 0 Then Exit Sub

        Dim frmSecRor As New FrmSearch
        ' With Group_1 hidden, only lists with a NULL ComNo are offered; otherwise only the chosen
        ' company's lists are offered.
        If Group_1.Visible = False Then
            frmSecRor.Query = "SELECT PriceExamNo AS i, PriceExamNo AS no, PriceExamName AS name FROM TblPriceExamNo WHERE ISNULL(Del,0)<>1 AND ComNo IS NULL"
        Else
            frmSecRor.Query = "SELECT PriceExamNo AS i, PriceExamNo AS no, PriceExamName AS name FROM TblPriceExamNo WHERE ISNULL(Del,0)<>1 AND ComNo=" & OBJ.ToDec(ComNo.Text)
        End If
        frmSecRor.GridView1.Columns.ColumnByName("colName").Caption = "الـقـائـمـة السعـريـة"
        frmSecRor.ShowDialog()
        If frmSecRor.ReturnedNo <> 0 Then
            PriceExamNo.Text = frmSecRor.ReturnedNo
            PriceExamName.Text = frmSecRor.ReturnedName
        End If
    End Sub
    Private Sub price_exam_name_KeyDown(sender As Object, e As KeyEventArgs) Handles PriceExamName.KeyDown
        ' A Nothing e is handled like Enter. The next branches can therefore assume e is set.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            ' In company mode a list cannot be created or edited without a company.
            If Group_1.Visible AndAlso OBJ.ToDec(ComNo.Text) = 0 Then XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار شـركة التـأمـيـن أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
            ' Enter saves only while the name is typeable; once the editor is set to
            ' DisableTextEditor, the later branches apply instead.
            If PriceExamName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor Then
                ' An empty list number means the typed name is a new list; otherwise the existing
                ' list is renamed.
                If PriceExamNo.Text.Trim = "" Then
                    If PriceExamName.Text.Trim = "" Then Exit Sub
                    ' In no-company mode, a name already used by a live list aborts without a
                    ' message. In company mode, names are not checked.
                    If Group_1.Visible = False AndAlso OBJ.CheckRecordExsist("SELECT PriceExamName FROM TblPriceExamNo WHERE PriceExamName=N'" & PriceExamName.Text.Trim.Replace("'", "''") & "' AND ISNULL(Del,0)<>1") Then Exit Sub
                    ' The new list's number is read back as the current highest id. If that row
                    ' carries the typed name, it is stamped with the saving user, date and time,
                    ' and with Del=0.
                    ERR = OBJ.AddNewRowByTableName("TblPriceExamNo", Me, False, Nothing)
                    If ERR = "" Then
                        PriceExamNo.Text = OBJ.GetMaxID("TblPriceExamNo", "PriceExamNo", "")
                        Using cn As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString)
                            cn.Open()
                            ' If the highest-numbered row does not carry the typed name, the
                            ' number is cleared and the handler leaves before the editor is
                            ' locked, so the name can still be typed.
                            If VelratoStoreRepository.Scalar(cn, Nothing, "SELECT PriceExamNo FROM TblPriceExamNo WHERE PriceExamNo=@PriceExamNo AND PriceExamName=@PriceExamName", "@PriceExamNo", OBJ.ToDec(PriceExamNo.Text), "@PriceExamName", PriceExamName.Text) Is Nothing Then PriceExamNo.Text = "" : Exit Sub
                        End Using
                        Dim StrTbl1 As String = "UPDATE TblPriceExamNo SET SaveUser=" & User & ", SaveDate='" & Format(Now, "yyyy-MM-dd") & "', SaveTime='" & Format(Now, "HH:mm:ss") & "', Del=0 WHERE PriceExamNo=" & OBJ.ToDec(PriceExamNo.Text) : OBJ.SqlCommand(StrTbl1, False)
                    End If
                Else
                    ' Editing an existing list needs confirmation, with No as the default.
                    Dim EditRec1 = XtraMessageBox.Show("هل تريد تأكـيـد التعديل ؟", "تأكيد التعديل", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                    If EditRec1 = vbNo Then Exit Sub
                    ' After the row update, the list is stamped with the editing user, date and
                    ' time.
                    ERR = OBJ.UpdateRowByTableName("TblPriceExamNo", "PriceExamNo", OBJ.ToDec(PriceExamNo.Text), Me, False, False, Nothing) : Dim StrTbl2 As String = "UPDATE TblPriceExamNo SET EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "' WHERE PriceExamNo=" & OBJ.ToDec(PriceExamNo.Text) : OBJ.SqlCommand(StrTbl2, False)
                End If
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmPriceExam.price_exam_name_KeyDown", Me, MessageBoxIcon.Exclamation)
                End If

                ' The name editor is locked after a create or edit attempt, even one that failed;
                ' later clicks and keys then go to the search.
                PriceExamName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
            End If
        ElseIf (Not IsNothing(e) AndAlso e.KeyCode = Keys.Enter) And PriceExamName.Text.Trim = "" Or (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then
            price_exam_name_ButtonClick(Nothing, Nothing)
        ElseIf Not IsNothing(e) AndAlso e.KeyCode = Keys.Delete AndAlso PriceExamName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            If OBJ.CheckRecordExsist("SELECT PriceExamNo FROM TblPriceExamNo WHERE PriceExamNo=" & OBJ.ToDec(PriceExamNo.Text) & " AND ISNULL(Del,0)<>1") = False Then XtraMessageBox.Show("عـذراً هـذه الـقـائـمـة الـسـعـريـة غـيـر مـوجـودة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
            Dim EditRec1 = XtraMessageBox.Show("هل تريد تأكـيـد حـذف الـقـائـمـة الـسـعـريـة بكامل خدماتها ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
            If EditRec1 = vbNo Then Exit Sub
            ' Prices for the list in every department are soft-deleted first. The list row itself
            ' is marked only when that step returns no error.
            Dim StrTbl3 As String = "UPDATE TblPriceExam SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE PriceExamNo=" & OBJ.ToDec(PriceExamNo.Text)
            ERR = OBJ.SqlCommand(StrTbl3, False)
            If ERR = "" Then
                Dim StrTbl4 As String = "UPDATE TblPriceExamNo SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE PriceExamNo=" & OBJ.ToDec(PriceExamNo.Text)
                ERR = OBJ.SqlCommand(StrTbl4, False)
            End If
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmPriceExam.price_exam_name_KeyDown", Me, MessageBoxIcon.Exclamation)
            End If

            ' Both fields are cleared whatever the outcome, so the form no longer points at the
            ' list.
            PriceExamName.Text = "" : PriceExamNo.Text = ""
        End If
    End Sub
    Private Sub price_exam_name_Click(sender As Object, e As EventArgs) Handles PriceExamName.Click
        ' A click that comes from the delete button was already handled as Delete and is dropped
        ' here.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        ' In pick-only mode, clicking the name opens the list search.
        If PriceExamName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then price_exam_name_ButtonClick(Nothing, Nothing)
    End Sub

End Class
