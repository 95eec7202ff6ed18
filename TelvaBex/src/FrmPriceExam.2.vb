' Loads the service-price grid for one price list and one department, and links that department's
' doctors to the price list. Fill_exam reads the saved TblPriceExam rows into the shared MyDt
' table and can append the department's items that have no price yet. The Load handler sets which
' share columns are visible for the form's mode, then starts a new record through BtnNew_Click.
' BtnAssignDoctors_Click needs saved prices for the chosen list and department, lets the user tick
' doctors, and then rewrites TblDoctor.PriceExamNo for that department in one server-side
' transaction.
Imports DevExpress.XtraEditors

Partial Public Class FrmPriceExam
    Inherits DevExpress.XtraEditors.XtraForm

    Sub Fill_exam()
        Try

            ' Is_Fill_exam turns True only after the grid has been bound, and the Catch block
            ' clears it again on any failure.
            Is_Fill_exam = False
            ' A zero in either the department or the price-list number means nothing can be
            ' loaded, so the grid is cleared and the method stops. The text is parsed with
            ' OBJ.ToDec.
            If OBJ.ToDec(EiadaNo.Text, Nothing) = 0 Or OBJ.ToDec(PriceExamNo.Text, Nothing) = 0 Then
                GridControl1.DataSource = Nothing
                Exit Sub
            End If
            Dim sql As String = "SELECT a.ItemID, b.ItemName AS ItemName, a.EiadaNo, a.ExamNo, c.EiadaName, FORMAT(a.ItemSar, 'n3') AS ItemSar, a.DocNisba, a.ComNisba, a.SickNisba, a.ExamCount, FORMAT(a.ExamMelsavel, 'n3') AS ExamMelsavel, a.PriceExamNo, exam_ok=1 FROM TblPriceExam a JOIN TblItem b ON a.ItemID=b.ItemID JOIN TblEiada c ON a.EiadaNo =c.EiadaNo WHERE ISNULL(a.Del,0)<>1 AND ISNULL(c.Del,0)<>1 AND PriceExamNo=" & OBJ.ToDec(PriceExamNo.Text, Nothing) & " AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text, Nothing) & " "
            MyDt = OBJ.GetDataTable(sql)
            ' Unless the checkbox Tag has been given a value, the checkbox is set from the data.
            ' If the list already has priced rows, only those rows are shown. If it has none,
            ' every item of the department is offered for pricing.
            If Ch_show_all_exam.Tag = "" Then
                If MyDt.Rows.Count > 0 Then
                    Ch_show_all_exam.Checked = False
                Else
                    Ch_show_all_exam.Checked = True
                End If

            End If
            If Is_Fill_exam = False Then
                If Ch_show_all_exam.Checked = True Then
                    ' Returns the department's items that are not yet priced. The selected columns
                    ' match the first query in the same order, so each ItemArray can be appended
                    ' to MyDt unchanged. The rows carry zero shares and exam_ok=0, which marks
                    ' them as unpriced. The NOT IN subquery filters by price list only, so an item
                    ' priced in this list under any department is left out.
                    Dim Sql_1 As String = "SELECT a.ItemID AS ItemID, a.ItemName AS ItemName, a.EiadaNo, a.ExamNo, b.EiadaName, FORMAT(a.ItemSar, 'n3') AS ItemSar, DocNisba='0 %', ComNisba='0 %', SickNisba='0 %', ExamCount=0, FORMAT(0, 'n3') AS ExamMelsavel, PriceExamNo=" & OBJ.ToDec(PriceExamNo.Text, Nothing) & ", exam_ok=0" & _
                                          " FROM TblItem a" & _
                                          " JOIN TblEiada b ON a.EiadaNo =b.EiadaNo" & _
                                          " WHERE a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text, Nothing) & " AND a.ItemID NOT IN (SELECT ItemID FROM TblPriceExam" & _
                                          " WHERE ISNULL(Del,0)<>1 AND PriceExamNo=" & OBJ.ToDec(PriceExamNo.Text, Nothing) & ")"
                    Dim DT_1 As DataTable = OBJ.GetDataTable(Sql_1)
                    For I As Integer = 0 To DT_1.Rows.Count - 1
                        ' Example: if 3 of a department's 5 items are priced, MyDt holds 3 rows
                        ' and DT_1 adds the other 2, so the grid shows 5 rows.
                        MyDt.Rows.Add(DT_1.Rows(I).ItemArray)
                    Next
                End If

                GridControl1.DataSource = MyDt
                Is_Fill_exam = True
            End If
        Catch ex As Exception
            ' On any error the grid is emptied, the error is shown and the flag is cleared for the
            ' next fill.
            Is_Fill_exam = False
            GridControl1.DataSource = Nothing
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmPriceExam.Fill_exam", Me, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    Private Sub FrmPriceExam_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' When Group_1 is hidden, the form runs in main price-list mode. In that mode the grid
        ' shows only the doctor share column, and the doctor-assignment button appears. Otherwise
        ' the doctor share column is hidden and the other share columns stay.
        If Group_1.Visible = False Then
            GridView1.Columns.ColumnByName("G_com_nisba").Visible = False
            GridView1.Columns.ColumnByName("G_sick_nisba").Visible = False
            GridView1.Columns.ColumnByName("G_exam_count").Visible = False
            GridView1.Columns.ColumnByName("G_exam_melsavel").Visible = False
            SideTop.Height = 75
        Else
            GridView1.Columns.ColumnByName("G_doc_nisba").Visible = False
        End If
        BtnAssignDoctors.Visible = Not Group_1.Visible
        ' Resets the form to a blank record after the columns are configured.
        BtnNew_Click(Nothing, Nothing)
    End Sub

    ' ══════════════════════════════════════════════════════════════════════
    '  ربط الأطباء (TblDoctor.PriceExamNo) بقائمة الأسعار (PriceExamNo)
    '         عند فتح النافذة من قائمة الأسعار الرئيسية
    ' ══════════════════════════════════════════════════════════════════════
    Private Sub BtnAssignDoctors_Click(sender As Object, e As EventArgs) Handles BtnAssignDoctors.Click
        If Group_1.Visible = True Then Exit Sub ' متاح فقط من قائمة الأسعار الرئيسية

        Dim _pricing_no As Object = OBJ.ToDec(PriceExamNo.Text, Nothing)
        Dim _eia_no As Object = OBJ.ToDec(EiadaNo.Text, Nothing)

        ' Both numbers come from ToDec, so a blank or unparsable box gives zero and stops the
        ' method with a warning.
        If _pricing_no = 0 Then
            XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار قـائـمـة الأسـعار أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        If _eia_no = 0 Then
            XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار الـقـسـم أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' فرض حفظ خدمات الفاتورة أولاً (نفس منطق شاشة الأطباء العادية)
        Dim chk_pricing_sql As String = "SELECT TOP(1) IDNumber FROM TblPriceExam" & _
                                        " WHERE PriceExamNo=" & _pricing_no & " AND EiadaNo=" & _eia_no & _
                                        " AND ISNULL(Del,0)<>1"
        ' Doctors can be linked only after at least one non-deleted price row exists for this list
        ' and department.
        If Not OBJ.CheckRecordExsist(chk_pricing_sql) Then
            XtraMessageBox.Show("الـرجـاء حـفـظ خـدمـات الـقـائـمـة لـهـذا الـقـسـم أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' جلب أطباء القسم
        Dim sql_doc As String = "SELECT DISTINCT d.DocNo, d.DocName, ISNULL(d.PriceExamNo,0) AS PriceExamNo" & _
                                " FROM TblDocEiada de" & _
                                " JOIN TblDoctor d ON d.DocNo=de.DocNo" & _
                                " WHERE de.EiadaNo=" & _eia_no & _
                                " AND ISNULL(de.Del,0)<>1" & _
                                " AND ISNULL(d.Del,0)<>1"
        Dim dt_doc As DataTable = OBJ.GetDataTable(sql_doc)
        If IsNothing(dt_doc) OrElse dt_doc.Rows.Count = 0 Then
            XtraMessageBox.Show("لا يـوجـد أطـبـاء مـرتـبـطـون بـهـذا الـقـسـم", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' تحضير الأطباء المرتبطين حالياً بهذه القائمة السعرية
        Dim selected_docs As New ArrayList
        Dim selected_ids As New List(Of String)
        For Each d_row As DataRow In dt_doc.Rows
            ' A doctor starts ticked in the chooser when their current PriceExamNo already equals
            ' this list. selected_docs is handed to the dialog, and selected_ids keeps the same
            ' numbers as strings for comparing later.
            If OBJ.ToDec(d_row("PriceExamNo"), Nothing) = _pricing_no Then
                Dim _d_no As Object = OBJ.ToDec(d_row("DocNo"), Nothing)
                selected_docs.Add(_d_no)
                selected_ids.Add(_d_no.ToString())
            End If
        Next

        ' عرض شاشة الأطباء لتحديد الربط
        Dim fr As New FrmSearchChecked
        fr.Text = "اخـتـيـار أطـبـاء الـقـسـم"
        fr.Rows = selected_docs
        fr.Query = "SELECT DISTINCT d.DocNo AS no, d.DocName AS name" & _
                   " FROM TblDocEiada de" & _
                   " JOIN TblDoctor d ON d.DocNo=de.DocNo" & _
                   " WHERE de.EiadaNo=" & _eia_no & _
                   " AND ISNULL(de.Del,0)<>1" & _
                   " AND ISNULL(d.Del,0)<>1" & _
                   " ORDER BY d.DocName"
        fr.G_name.Caption = "اسـم الـطـبـيـب / الـفـنـي"

        ' fr.Rows goes in as the pre-ticked doctors and comes back as the user's final selection.
        ' Cancelling the dialog makes no changes.
        If fr.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

        Dim new_selected_docs As ArrayList = fr.Rows
        If IsNothing(new_selected_docs) Then new_selected_docs = New ArrayList

        Dim new_selected_ids As New List(Of String)
        For Each k_row In new_selected_docs
            ' Values that are zero or negative and duplicate values are dropped, so the IN lists
            ' below hold only distinct positive doctor numbers.
            Dim _k As Object = OBJ.ToDec(k_row, Nothing)
            If _k > 0 AndAlso Not new_selected_ids.Contains(_k.ToString()) Then
                new_selected_ids.Add(_k.ToString())
            End If
        Next

        ' حساب الإضافات والحذف لعرضها للمستخدم
        Dim added_count As Integer = 0
        ' Example: if the doctors before were {4, 7} and the doctors after are {7, 9}, then 9 is
        ' added and 4 is removed, giving added_count=1 and removed_count=1. When both counts are
        ' zero, nothing is written.
        For Each id In new_selected_ids
            If Not selected_ids.Contains(id) Then added_count += 1
        Next

        Dim removed_count As Integer = 0
        For Each id In selected_ids
            If Not new_selected_ids.Contains(id) Then removed_count += 1
        Next

        If added_count = 0 AndAlso removed_count = 0 Then
            XtraMessageBox.Show("لا تـوجـد تـغـيـيـرات فـي ربـط الأطـبـاء", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' طلب تأكيد من المستخدم
        Dim _pricing_name As String = PriceExamName.Text.Trim()
        If XtraMessageBox.Show("هـل تـريـد حـفـظ ربـط الأطـبـاء بـالـقـائـمـة الـسـعـريـة الـحـالـيـة (" & _pricing_name & ") ؟" & vbCrLf &
                               "إضـافـة: " & added_count & "    إزالـة: " & removed_count,
                               "تـأكـيـد الـحـفـظ", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

            ' The edit date and time are taken once, so both UPDATE statements stamp the same
            ' values.
            Dim _d_in_now As String = Format(Now, "yyyy-MM-dd")
            Dim _t_in_now As String = Format(Now, "HH:mm:ss")

            ' XACT_ABORT together with TRY/CATCH means a failure in either UPDATE rolls back both
            ' of them, so the doctor links are never left half changed.
            Dim transaction_sql As String = "SET XACT_ABORT ON; BEGIN TRY BEGIN TRANSACTION; "

            ' 1. تحديث الأطباء المضافين للقائمة السعرية
            If new_selected_ids.Count > 0 Then
                ' Every selected doctor is written, including doctors already linked. PriceNo is
                ' cleared at the same time as PriceExamNo is set.
                transaction_sql &= "UPDATE TblDoctor SET PriceNo=NULL, PriceExamNo=" & _pricing_no & _
                                   ", EditUser=" & User & _
                                   ", EditDate='" & _d_in_now & "'" & _
                                   ", EditTime='" & _t_in_now & "'" & _
                                   " WHERE DocNo IN (" & String.Join(",", new_selected_ids.ToArray()) & ")" & _
                                   " AND ISNULL(Del,0)<>1; "
            End If

            ' 2. إزالة الربط من الأطباء غير المحددين حالياً في هذه القائمة السعرية لهذا القسم
            Dim extra_doc_condition As String = ""
            ' When no doctor is selected, there is no exclusion, so the second UPDATE unlinks
            ' every doctor of this department from this list.
            If new_selected_ids.Count > 0 Then
                extra_doc_condition = " AND d.DocNo NOT IN (" & String.Join(",", new_selected_ids.ToArray()) & ")"
            End If

            ' Unlinks only non-deleted doctors who point at this list, belong to this department,
            ' and were not selected. Doctors of other departments who share the same list keep
            ' their link.
            transaction_sql &= "UPDATE d SET PriceNo=NULL, PriceExamNo=NULL, EditUser=" & User & _
                               ", EditDate='" & _d_in_now & "', EditTime='" & _t_in_now & "'" & _
                               " FROM TblDoctor d" & _
                               " WHERE ISNULL(d.Del,0)<>1" & _
                               " AND ISNULL(d.PriceExamNo,0)=" & _pricing_no & _
                               " AND EXISTS (SELECT 1 FROM TblDocEiada de" & _
                                            " WHERE de.DocNo=d.DocNo" & _
                                            " AND de.EiadaNo=" & _eia_no & _
                                            " AND ISNULL(de.Del,0)<>1)" & _
                                            extra_doc_condition & "; "

            ' THROW re-raises the error after the rollback, so the failure reaches the client
            ' call.
            transaction_sql &= "COMMIT TRANSACTION; END TRY BEGIN CATCH IF @@TRANCOUNT>0 ROLLBACK TRANSACTION; THROW; END CATCH;"

            ' OBJ.SqlCommand returns error text, and any non-blank result is treated as failure
            ' before anything is logged.
            ERR = OBJ.SqlCommand(transaction_sql, False)
            If ERR.Trim() <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmPriceExam.BtnAssignDoctors_Click", Me, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Records the change in the user history under the price-list number, with the
            ' department name and the added and removed counts.
            SetUserHistory(0, CLng(_pricing_no), "حفظ ربط قائمة أسعار الأطباء", "إسناد القائمة السعرية [ " & _pricing_name & " ] للقسم [ " & EiadaName.Text.Trim() & " ] - إضافة [ " & added_count & " ] وإزالة [ " & removed_count & " ] عند الساعة: " & Now)
            XtraMessageBox.Show("تـم حـفـظ ربـط الأطـبـاء بـالـقـائـمـة الـسـعـريـة [ " & _pricing_name & " ]", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub


End Class
