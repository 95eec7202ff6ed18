' Maintains TblNisba rows, each tying a section (EiadaNo), a doctor (DocNo), a service item
' (exam_no) and a price category (PriceNo) to a percentage held in alnisba. The user narrows the
' choice step by step: section type, then section, then doctor, then item. Each step opens a modal
' FrmSearch lookup whose query is filtered by the previous choice. The TextChanged handlers on the
' number fields blank the dependent fields so an earlier pick cannot survive a change of its
' parent. IDNumber holds the current row's key: zero means save inserts, nonzero means save
' updates. It is filled either by the item lookup when a matching live row exists or by
' double-clicking a grid row. Save and delete both end by reloading the grid for the current
' section, and for the doctor too when save runs.
Imports DevExpress.XtraEditors

Public Class FrmNisba
    Public Property Frm_load As String = ""
    Public Property SelectedEiadaTypeName As String = ""
    Public Property SelectedEiadaName As String = ""
    Public Property SelectedDocName As String = ""

#Region "Form Load"

    ''' <summary>
    ''' Starts the form through the New routine, so the first display uses the same clearing and
    ''' grid logic as the New button.
    ''' </summary>
    Private Sub FrmNisba_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        BtnNew_Click(Nothing, Nothing)
    End Sub

#End Region

#Region "Save, Delete, New, Print Buttons"

    ''' <summary>
    ''' Saves the entry shown on the form. F10 and F11 also land here. The key numbers are checked
    ''' first, then each required field with a message, then the insert or update, and finally a
    ''' grid reload for the current section and doctor.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Dim SQL As String

        ' A zero section, doctor or item number ends the save without any message, unlike the
        ' named checks below.
        If OBJ.ToDec(EiadaNo.Text, Nothing) = 0 Or OBJ.ToDec(DocNo.Text, Nothing) = 0 Or OBJ.ToDec(exam_no.Text, Nothing) = 0 Then Exit Sub

        If EiadaName.Text.Trim = "" Then
            DevExpress.XtraEditors.XtraMessageBox.Show("يـجـب إخـتيـار الـقـسـم أولاً", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Return
        End If
        If DocName.Text.Trim = "" Then
            DevExpress.XtraEditors.XtraMessageBox.Show("يـجـب إخـتيـار اسـم الـطـبـيـب أولاً", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Return
        End If
        If ItemName.Text.Trim = "" Then
            DevExpress.XtraEditors.XtraMessageBox.Show("يـجـب إخـتيـار الـتـشخـيـص أولاً", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Return
        End If

        If OBJ.ToDec(PriceNo.Text, Nothing) = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("يـجـب إخـتيـار الـفـئـة الـسـعـريـة أولاً", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Return
        End If

        If alnisba.Text.Trim = "" Then
            DevExpress.XtraEditors.XtraMessageBox.Show("الرجـاء التـأكـد مـن إدخـال الـنسـبـة", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            ' Focuses and selects the percentage so the user can retype it straight away.
            alnisba.Select() : alnisba.SelectAll() : Exit Sub
        End If

        ' A zero IDNumber means no existing row is loaded, so a new row is inserted. Its Identity
        ' then becomes IDNumber, so the stamp UPDATE and the history entry point at the new row.
        If OBJ.ToDec(IDNumber.Text, Nothing) = 0 Then
            Dim insertResult = OBJ.AddNewRowByTableNameWithIdentityCached("TblNisba", "IDNumber", OBJ.ToDec(User, Nothing), Me, 0, 0)
            ERR = insertResult.ErrorMessage
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmNisba.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
            Else
                IDNumber.Text = insertResult.Identity
                ' Records the saving user, the date as a year-month-day string and the time as a
                ' 24-hour clock string. It also writes Del=0 so the new row passes the
                ' ISNULL(Del,0)<>1 filters used by every grid query.
                SQL = "UPDATE TblNisba SET SaveUser=" & User & ", SaveDate='" & Format(Now, "yyyy-MM-dd") & "', SaveTime='" & Format(Now, "HH:mm:ss") & "', Del=0 WHERE IDNumber=" & OBJ.ToDec(IDNumber.Text, Nothing)
                OBJ.SqlCommand(SQL, False)
                SetUserHistory(0, OBJ.ToDec(IDNumber.Text, Nothing), "إضافة نسبة طبيب", "إضافة نسبة طبيب [ " & DocName.Text.Trim & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            End If

        Else
            ' Button2 (No) is the default, so pressing Enter on the prompt cancels the update.
            If XtraMessageBox.Show("هل تريد تأكـيـد التعديل ؟", "تأكيد التعديل", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then Exit Sub
            ERR = OBJ.UpdateRowByTableName("TblNisba", "IDNumber", OBJ.ToDec(IDNumber.Text, Nothing), Me, False, False, Nothing)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmNisba.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
            Else
                ' Edits get their own Edit* stamps, so the Save* stamps written on insert stay as
                ' they were.
                SQL = "UPDATE TblNisba SET EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "' WHERE IDNumber=" & OBJ.ToDec(IDNumber.Text, Nothing)
                OBJ.SqlCommand(SQL, False)
                SetUserHistory(0, OBJ.ToDec(IDNumber.Text, Nothing), "تعديل نسبة طبيب", "تعديل نسبة طبيب [ " & DocName.Text.Trim & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            End If
        End If

        ' The inner joins show a row only when its section, its item (matched on both ExamNo and
        ' EiadaNo), its doctor and its price rows all exist. Deleted flags are tested on the
        ' nisba, section, doctor and price rows, but not on the item row.
        SQL = "SELECT * FROM TblNisba a " &
              "JOIN TblEiada b ON a.EiadaNo =b.EiadaNo " &
            "JOIN TblItem c ON a.ExamNo=c.ExamNo AND a.EiadaNo =c.EiadaNo " &
              "JOIN TblDoctor d ON a.DocNo =d.DocNo " &
              "JOIN TblPrice e ON a.PriceNo=e.PriceNo " &
            "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND ISNULL(d.Del,0)<>1 AND ISNULL(e.Del,0)<>1 AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text, Nothing) & " AND a.DocNo =" & OBJ.ToDec(DocNo.Text, Nothing) & " ORDER BY a.IDNumber"
        OBJ.FillDataGrid(GridControl1, SQL, False)

        ' Only moves focus to New; the form keeps the saved values until New is pressed.
        BtnNew.Select()
    End Sub

    ''' <summary>
    ''' Deletes softly by setting Del=1 with delete stamps; the row stays in TblNisba. With no
    ''' loaded key it does nothing. The confirmation defaults to No.
    ''' </summary>
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If OBJ.ToDec(IDNumber.Text, Nothing) = 0 Then Exit Sub
        If XtraMessageBox.Show("هل تريد تأكـيـد الـحـذف ؟", "تأكيد الـحـذف", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then Exit Sub
        Dim SQL As String = "UPDATE TblNisba SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE IDNumber=" & OBJ.ToDec(IDNumber.Text, Nothing)
        ERR = OBJ.SqlCommand(SQL, False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmNisba.BtnDelete_Click", Me, MessageBoxIcon.Exclamation)
        Else
            SetUserHistory(0, OBJ.ToDec(IDNumber.Text, Nothing), "حذف نسبة طبيب", "حذف نسبة طبيب [ " & DocName.Text.Trim & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")
        End If
        ' IDNumber is still nonzero here, so New takes its Group_2 branch rather than clearing the
        ' whole form.
        BtnNew_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Resets the entry area and reloads the grid. When no row is loaded the whole form is cleared;
    ''' otherwise only Group_2 is. If a section is still set, the grid shows its rows, narrowed to
    ''' the doctor when one is set. Example: EiadaNo 3 and DocNo 0 leave where empty, so every live
    ''' row of section 3 is listed.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        GridControl1.DataSource = Nothing
        If OBJ.ToDec(IDNumber.Text, Nothing) = 0 Then
            OBJ.ClearControls(Me, "CLEAR")
        Else
            OBJ.ClearControls(Group_2, "CLEAR")
        End If

        Dim where As String = "", SQL As String
        If OBJ.ToDec(EiadaNo.Text, Nothing) <> 0 Then
            ' Filters by doctor only when one is chosen, so a section alone still lists all of its
            ' doctors' rows.
            If OBJ.ToDec(DocNo.Text, Nothing) <> 0 Then
                where &= " AND a.DocNo =" & OBJ.ToDec(DocNo.Text, Nothing) & " "
            End If

            SQL = "SELECT * FROM TblNisba a " &
                  "JOIN TblEiada b ON a.EiadaNo =b.EiadaNo " &
                "JOIN TblItem c ON a.ExamNo=c.ExamNo AND a.EiadaNo =c.EiadaNo " &
                  "JOIN TblDoctor d ON a.DocNo =d.DocNo " &
                  "JOIN TblPrice e ON a.PriceNo=e.PriceNo " &
                "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND ISNULL(d.Del,0)<>1 AND ISNULL(e.Del,0)<>1 AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text, Nothing) & " " & where & " ORDER BY a.IDNumber"
            OBJ.FillDataGrid(GridControl1, SQL, False)
        End If

        ' Returns focus to the first lookup in the selection chain.
        EiadaTypeName.Select()
    End Sub

    ''' <summary>
    ''' Prints whatever the grid currently holds, framed with the caption, the user and the time. A
    ''' filter line is added only when both its number and its name are filled, so a half-cleared
    ''' selection is not printed as a filter.
    ''' </summary>
    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim frameInfo As New VelratoReportFrameInfo With {
            .Title = SilaGridPrint.TitleFromCaption(Me.Text),
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        If OBJ.ToDec(EiadaTypeNo.Text, Nothing) <> 0 AndAlso EiadaTypeName.Text.Trim.Length > 0 Then frameInfo.FilterLines.Add("نوع القسم: " & EiadaTypeName.Text.Trim)
        If OBJ.ToDec(EiadaNo.Text, Nothing) <> 0 AndAlso EiadaName.Text.Trim.Length > 0 Then frameInfo.FilterLines.Add("القسم: " & EiadaName.Text.Trim)
        If OBJ.ToDec(DocNo.Text, Nothing) <> 0 AndAlso DocName.Text.Trim.Length > 0 Then frameInfo.FilterLines.Add("الطبيب: " & DocName.Text.Trim)

        SilaGridPrint.ShowPreview(GridView1.GridControl, frameInfo)
        ' The history entry uses 0 as its record key because printing concerns no single row.
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
    End Sub

#End Region

#Region "ItemName Events"

    ''' <summary>
    ''' Opens the item lookup. The delete button instead clears the item through the Delete-key
    ''' path, and marks the editor so the Click that follows is consumed by ConsumeDeleteButtonClick
    ''' rather than reopening the lookup.
    ''' </summary>
    Private Sub ItemName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ItemName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' Any exception in the lookup or the queries below blanks the item name and number, so
        ' save's zero-item check then stops a half-filled entry.
        Try
            Using frmS As New FrmSearch
            Dim SQL As String = "SELECT ExamNo AS i, ExamNo AS no, ItemName AS name FROM TblItem WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text, Nothing)
            frmS.Query = SQL
            frmS.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـخـدمـة"
            frmS.ShowDialog()

            ' A zero ReturnedNo means the lookup was closed without a pick; Exit Sub leaves the
            ' method, the Using block disposes the search form, and the current item stays.
            If frmS.ReturnedNo = 0 Then Exit Sub
            exam_no.Text = frmS.ReturnedNo
            ItemName.Text = frmS.ReturnedName

            ' Clears the percentage and price first so values from the previous item cannot carry
            ' over to the new one.
            alnisba.Text = ""
            PriceNo.Text = "" : PriceName.Text = ""

            ' Looks for a live row with the same section, doctor and item. If one exists its key
            ' goes into IDNumber, so the next save updates that row instead of inserting a second
            ' one for the same combination.
            SQL = "SELECT IDNumber FROM TblNisba WHERE ISNULL(Del,0)<>1 AND EiadaNo=" & OBJ.ToDec(EiadaNo.Text, Nothing) & " AND DocNo=" & OBJ.ToDec(DocNo.Text, Nothing) & " AND ExamNo=" & OBJ.ToDec(exam_no.Text, Nothing)
            IDNumber.Text = OBJ.ToDec(OBJ.GetValue(SQL, "IDNumber"), Nothing)
            If OBJ.ToDec(IDNumber.Text, Nothing) > 0 Then
                ' This query also requires a live price row. If the linked price category is
                ' deleted, no row comes back, so the fields stay blank while IDNumber remains set.
                SQL = "SELECT Alnisba, a.PriceNo, b.PriceName FROM TblNisba a JOIN TblPrice b on a.PriceNo=b.PriceNo WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND EiadaNo=" & OBJ.ToDec(EiadaNo.Text, Nothing) & " AND DocNo=" & OBJ.ToDec(DocNo.Text, Nothing) & " AND ExamNo=" & OBJ.ToDec(exam_no.Text, Nothing)
                Dim dt As DataTable = OBJ.GetDataTable(SQL)
                If dt.Rows.Count > 0 Then
                    alnisba.Text = dt.Rows(0)("Alnisba")
                    PriceNo.Text = dt.Rows(0)("PriceNo")
                    PriceName.Text = dt.Rows(0)("PriceName")
                End If
            Else
                ' For a new combination the percentage defaults to the doctor's DocNisba, and the
                ' price category is left for the user to choose.
                alnisba.Text = OBJ.GetValue("SELECT DocNisba FROM TblDoctor WHERE ISNULL(Del,0)<>1 AND DocNo=" & OBJ.ToDec(DocNo.Text, Nothing), "DocNisba")
            End If
            End Using
        Catch ex As Exception
            ItemName.Text = "" : exam_no.Text = ""
        End Try
    End Sub

    ''' <summary>
    ''' Enter on an empty editor, Up or Down opens the lookup. Back or Delete clears the name and
    ''' number, except when the editor uses the Standard text style, where those keys edit the text
    ''' as usual.
    ''' </summary>
    Private Sub ItemName_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemName.KeyDown
        If (e.KeyCode = Keys.Enter And ItemName.Text.Trim = "") Or (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then
            ItemName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back) Or (e.KeyCode = Keys.Delete) Then
            If ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            ItemName.Text = "" : exam_no.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A click opens the lookup, unless it follows a delete-button press or the editor accepts
    ''' typed text.
    ''' </summary>
    Private Sub ItemName_Click(sender As Object, e As EventArgs) Handles ItemName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        ItemName_ButtonClick(Nothing, Nothing)
    End Sub

#End Region

#Region "EiadaTypeName Events"

    ''' <summary>
    ''' Section-type lookup over live TblEiadaType rows. Setting EiadaTypeNo fires
    ''' EiadaTypeNo_TextChanged, which blanks the section and doctor.
    ''' </summary>
    Private Sub EiadaTypeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaTypeName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaTypeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Using frmS As New FrmSearch
        Dim SQL As String = "SELECT EiadaTypeNo AS i, EiadaTypeNo AS no, EiadaTypeName AS name FROM TblEiadaType WHERE ISNULL(Del,0)<>1"
        frmS.Query = SQL
        frmS.GridView1.Columns.ColumnByName("colName").Caption = "نـوع الـقـسـم"
        frmS.ShowDialog()

        If frmS.ReturnedNo = 0 Then Exit Sub
        EiadaTypeNo.Text = frmS.ReturnedNo
        EiadaTypeName.Text = frmS.ReturnedName
        End Using

        ' Runs only after an actual pick, because the Exit Sub above leaves the whole method when
        ' nothing is chosen.
        BtnNew_Click(Nothing, Nothing)
    End Sub

    Private Sub EiadaTypeName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaTypeName.KeyDown
        If (e.KeyCode = Keys.Enter And EiadaTypeName.Text.Trim = "") Or (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back) Or (e.KeyCode = Keys.Delete) Then
            If EiadaTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            EiadaTypeName.Text = "" : EiadaTypeNo.Text = ""
        End If
    End Sub

    Private Sub EiadaTypeName_Click(sender As Object, e As EventArgs) Handles EiadaTypeName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EiadaTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        EiadaTypeName_ButtonClick(Nothing, Nothing)
    End Sub

#End Region

#Region "EiadaName Events"

    ''' <summary>
    ''' Clears the section and doctor on every change of the type number, whatever caused it,
    ''' because both depend on the type.
    ''' </summary>
    Private Sub EiadaTypeNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaTypeNo.TextChanged
        EiadaNo.Text = "" : EiadaName.Text = "" : DocNo.Text = "" : DocName.Text = ""
    End Sub

    ''' <summary>
    ''' The section lookup needs a chosen type and otherwise does nothing. After a pick, the grid
    ''' lists every live row of that section across all doctors.
    ''' </summary>
    Private Sub EiadaName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If OBJ.ToDec(EiadaTypeNo.Text, Nothing) <> 0 Then

            Using frmS As New FrmSearch
            Dim SQL As String = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada WHERE ISNULL(Del,0)<>1 AND EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text, Nothing)
            frmS.Query = SQL
            frmS.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـقـسـم"
            frmS.ShowDialog()

            If frmS.ReturnedNo = 0 Then Exit Sub
            EiadaNo.Text = frmS.ReturnedNo
            EiadaName.Text = frmS.ReturnedName

            SQL = "SELECT * FROM TblNisba a " &
                       "JOIN TblEiada b ON a.EiadaNo =b.EiadaNo " &
                    "JOIN TblItem c ON a.ExamNo=c.ExamNo AND a.EiadaNo =c.EiadaNo " &
                       "JOIN TblDoctor d ON a.DocNo =d.DocNo " &
                       "JOIN TblPrice e ON a.PriceNo=e.PriceNo " &
                    "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND ISNULL(d.Del,0)<>1 AND ISNULL(e.Del,0)<>1 AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text, Nothing) & " ORDER BY a.IDNumber"
            OBJ.FillDataGrid(GridControl1, SQL, False)
            End Using
        End If
    End Sub

    Private Sub EiadaName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaName.KeyDown
        If (e.KeyCode = Keys.Enter And EiadaName.Text.Trim = "") Or (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then
            EiadaName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back) Or (e.KeyCode = Keys.Delete) Then
            If EiadaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            EiadaName.Text = "" : EiadaNo.Text = ""
        End If
    End Sub

    Private Sub EiadaName_Click(sender As Object, e As EventArgs) Handles EiadaName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EiadaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        EiadaName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The Focused test limits this clearing to changes made while the user is on EiadaName.
    ''' Changes made while focus is elsewhere leave the doctor, item, price, percentage and key
    ''' untouched.
    ''' </summary>
    Private Sub EiadaNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaNo.TextChanged
        ' In a single-line If every colon-separated statement after Then belongs to the condition,
        ' so all of these fields are cleared together or none are.
        If EiadaName.Focused Then DocNo.Text = "" : DocName.Text = "" : IDNumber.Text = "" : exam_no.Text = "" : ItemName.Text = "" : PriceNo.Text = "" : PriceName.Text = "" : alnisba.Text = ""
    End Sub

#End Region

#Region "DocName Events"

    ''' <summary>
    ''' Offers only doctors linked to the chosen section through TblDocEiada, with both the link and
    ''' the doctor live. After a pick, the grid is narrowed to that section and doctor, and focus
    ''' moves on to the item.
    ''' </summary>
    Private Sub DocName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DocName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            DocName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If OBJ.ToDec(EiadaNo.Text, Nothing) <> 0 Then
            Using frmS As New FrmSearch
            Dim SQL As String = "SELECT a.DocNo AS i, a.DocNo AS no, b.DocName AS name FROM TblDocEiada a JOIN TblDoctor b ON a.DocNo =b.DocNo WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text, Nothing)
            frmS.Query = SQL
            frmS.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـطـبـيـب"
            frmS.ShowDialog()

            If frmS.ReturnedNo = 0 Then Exit Sub
            DocNo.Text = frmS.ReturnedNo
            DocName.Text = frmS.ReturnedName

            SQL = "SELECT * FROM TblNisba a " &
                  "JOIN TblEiada b ON a.EiadaNo =b.EiadaNo " &
                "JOIN TblItem c ON a.ExamNo=c.ExamNo AND a.EiadaNo =c.EiadaNo " &
                  "JOIN TblDoctor d ON a.DocNo =d.DocNo " &
                  "JOIN TblPrice e ON a.PriceNo=e.PriceNo " &
                "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND ISNULL(d.Del,0)<>1 AND ISNULL(e.Del,0)<>1 AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text, Nothing) & " AND a.DocNo =" & OBJ.ToDec(DocNo.Text, Nothing) & " ORDER BY a.IDNumber"
            OBJ.FillDataGrid(GridControl1, SQL, False)

            ItemName.Select()
            End Using
        End If
    End Sub

    Private Sub DocName_KeyDown(sender As Object, e As KeyEventArgs) Handles DocName.KeyDown
        If (e.KeyCode = Keys.Enter And DocName.Text.Trim = "") Or (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then
            DocName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back) Or (e.KeyCode = Keys.Delete) Then
            If DocName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            DocName.Text = "" : DocNo.Text = ""
        End If
    End Sub

    Private Sub DocName_Click(sender As Object, e As EventArgs) Handles DocName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If DocName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        DocName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Like EiadaNo_TextChanged, but keeps the section. It runs only while DocName has focus and
    ''' clears everything that depends on the doctor.
    ''' </summary>
    Private Sub DocNo_TextChanged(sender As Object, e As EventArgs) Handles DocNo.TextChanged
        If DocName.Focused Then IDNumber.Text = "" : exam_no.Text = "" : ItemName.Text = "" : PriceNo.Text = "" : PriceName.Text = "" : alnisba.Text = ""
    End Sub

#End Region

#Region "PriceName Events"

    ''' <summary>
    ''' The price lookup lists every live category with no dependency on the other fields, and only
    ''' sets the two price fields.
    ''' </summary>
    Private Sub PriceName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PriceName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            PriceName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Using frmS As New FrmSearch
        Dim SQL As String = "SELECT PriceNo AS i, PriceNo AS no, PriceName AS name FROM TblPrice WHERE ISNULL(Del,0)<>1"
        frmS.Query = SQL
        frmS.GridView1.Columns.ColumnByName("colName").Caption = "الـفئـة السعـريـة"
        frmS.ShowDialog()

        If frmS.ReturnedNo = 0 Then Exit Sub
        PriceNo.Text = frmS.ReturnedNo
        PriceName.Text = frmS.ReturnedName
        End Using
    End Sub

    Private Sub PriceName_KeyDown(sender As Object, e As KeyEventArgs) Handles PriceName.KeyDown
        If (e.KeyCode = Keys.Enter And PriceName.Text.Trim = "") Or (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then
            PriceName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back) Or (e.KeyCode = Keys.Delete) Then
            If PriceName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            PriceName.Text = "" : PriceNo.Text = ""
        End If
    End Sub

    Private Sub PriceName_Click(sender As Object, e As EventArgs) Handles PriceName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If PriceName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        PriceName_ButtonClick(Nothing, Nothing)
    End Sub

#End Region

#Region "Alnisba Events"

    ''' <summary>
    ''' Enter moves focus to Save without saving, so a second Enter is needed to store the row.
    ''' </summary>
    Private Sub alnisba_KeyDown(sender As Object, e As KeyEventArgs) Handles alnisba.KeyDown
        If e.KeyCode = Keys.Enter Then BtnSave.Select()
    End Sub

    ''' <summary>
    ''' Loads the focused grid row into the form. The key is read before ClearControls and written
    ''' back after the fill, so the form ends holding that row's key and the next save updates it.
    ''' The query adds its own a.Del filter.
    ''' </summary>
    Private Sub GridView_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            If GridView1.GetFocusedRowCellValue(G_IDNumber) = Nothing Then Exit Sub
            Dim rowId As Object = OBJ.ToDec(GridView1.GetFocusedRowCellValue(G_IDNumber), Nothing)
            OBJ.ClearControls(Me, "CLEAR")

            Dim SQL As String = "SELECT * FROM TblNisba a " &
              "JOIN TblEiada b ON a.EiadaNo =b.EiadaNo " &
            "JOIN TblItem c ON a.ExamNo=c.ExamNo AND a.EiadaNo =c.EiadaNo " &
              "JOIN TblDoctor d ON a.DocNo =d.DocNo " &
              "JOIN TblPrice e ON a.PriceNo=e.PriceNo " &
            "WHERE a.IDNumber=" & GridView1.GetFocusedRowCellValue(G_IDNumber) & " AND ISNULL(a.Del,0)<>1"
            ' Receives the joined query and the form itself to populate.
            OBJ.GetDataRowByQuery(SQL, Me)
            IDNumber.Text = rowId
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.",
                ex,
                "FrmNisba.GridView_DoubleClick",
                Me,
                ex.Message,
                MessageBoxIcon.Exclamation,
                "")
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the " %" suffix on the percentage. The Contains test both skips text that is already
    ''' formatted and ends the re-entry caused by setting Text inside this handler. Example: typing
    ''' 5 gives "5", which becomes "5 %" with the caret at 1, before the suffix. Typing 0 next gives
    ''' "50 %", which is left as it is.
    ''' </summary>
    Private Sub alnisba_TextChanged(sender As Object, e As EventArgs) Handles alnisba.TextChanged
        If alnisba.Text = "" Or alnisba.Text.Contains(" %") Then Exit Sub
        ' Only the part before any percent sign is parsed, so a suffix that was partly edited is
        ' dropped before reformatting.
        Dim tt As Object = OBJ.ToDec(alnisba.Text.Split("%"c)(0), Nothing)
        alnisba.Text = tt & " %"
        alnisba.SelectionStart = alnisba.Text.Length - 2
    End Sub

    Private Sub txt_KeyPress(sender As Object, e As KeyPressEventArgs) Handles alnisba.KeyPress
        Dim txt As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        ' Every key press in alnisba is filtered by OBJ.AllowDicemal, which receives the editor,
        ' the event and 3.
        OBJ.AllowDicemal(txt, e, 3)
    End Sub

    Private Sub alnisba_nisba_Enter(sender As Object, e As EventArgs) Handles alnisba.Enter
        ' Selecting all on entry lets typing replace the whole value, suffix included.
        alnisba.SelectAll()
    End Sub

    ''' <summary>
    ''' Derives the percentage from two prompts: the service price and the doctor's share. Example:
    ''' price 200 and share 50 give 50/200 = 0.25, which is written as 25.000. alnisba_TextChanged
    ''' then appends " %". A zero price or share ends the calculation, which also keeps the division
    ''' from running with a zero divisor.
    ''' </summary>
    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles btn_nisba.Click
        Dim Price As Object = OBJ.ToDec(DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال سـعر الـخـدمـة...", "الأطباء والفنيون", ""), Nothing)
        If Price = 0 Then Exit Sub
        Dim Nisba As Object = OBJ.ToDec(DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال نـصـيـب الـطبـيـب...", "الأطباء والفنيون", ""), Nothing)
        If Nisba = 0 Then Exit Sub
        Dim tt As Decimal = Nisba / Price
        alnisba.Text = Format(tt * 100, "n3")
    End Sub

#End Region

#Region "Keyboard Shortcuts"

    ''' <summary>
    ''' Form-level shortcuts: F10 and F11 both save, F12 deletes, F1 runs New and F2 prints. Escape
    ''' with no modifier closes the form only when VelratoEscClose.ShouldClose allows it. Handled is
    ''' set so the key goes no further.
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
            Me.Close()
            Exit Sub
        End If
    End Sub

#End Region

End Class
