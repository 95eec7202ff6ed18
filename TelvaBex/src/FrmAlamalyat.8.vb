' Event handlers that reload the form from a typed or chosen number and step through operation
' records. Operation, patient-file and admission numbers each have a KeyDown loader, and the
' QaidID and dialog lookups feed one of them. Each loader keeps the same order: it reads the
' number, calls BtnNew_Click, clears the patient fields, then queries and fills. Lookups call a
' loader with Nothing arguments, which skips its Enter-key test. The patient loader hands off to
' the admission loader when an open admission exists. Loading an operation also replaces the
' shared MyDt table behind GridControl1 with that operation's doctor rows.
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.XtraRichEdit
Partial Public Class FrmAlamalyat
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub AmalyaNo_KeyDown(sender As Object, e As KeyEventArgs) Handles AmalyaNo.KeyDown
        Try
            ' Enter is the only key that triggers a load; a Nothing event comes from the lookups
            ' and navigation buttons, which have already put the number in AmalyaNo.
            If e IsNot Nothing AndAlso e.KeyCode <> Keys.Enter Then Exit Sub
            ' When UserDr is Nothing the permission test is skipped entirely; otherwise CanExecute
            ' gets the permission key plus whether the user's ChEditAlamalyat column is nonzero.
            If Not IsNothing(UserDr) Then
                If Not SilaPermissionEvaluator.CanExecute("hospital.editoperations.access", OBJ.ToDec(UserDr("ChEditAlamalyat")) <> 0) Then
                    XtraMessageBox.Show(NoPermissionMessage, "الأمـأن", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            ' The typed number is saved before BtnNew_Click and the clears run, and this saved
            ' copy, not the text box, drives both queries.
            Dim OldAmalyaNo = OBJ.ToDec(AmalyaNo.Text)
            BtnNew_Click(Nothing, Nothing)

            SickNo.Text = ""
            SickName.Text = ""
            TreeID.Text = ""
            ComNo.Text = ""
            ' A zero or non-numeric entry leaves the form blank after the reset.
            If OBJ.ToDec(OldAmalyaNo) = 0 Then Exit Sub
            ' The inner joins mean an operation whose patient, department type or department row
            ' is missing loads nothing. The department and patient must also not be marked
            ' deleted. The item join is outer, so the operation loads without an item.
            Dim Sql = "SELECT FORMAT(Alqema, 'n3') AS Alqema, b.ComNo, * FROM TblAlamalyat a JOIN TblSick b ON a.SickNo =b.SickNo JOIN TblEiadaType c ON a.EiadaTypeNo=c.EiadaTypeNo JOIN TblEiada d ON a.EiadaNo =d.EiadaNo LEFT JOIN TblItem e ON a.ItemID=e.ItemID WHERE a.AmalyaNo =" & OldAmalyaNo & " AND a.Del<>1 AND ISNULL(b.Del,0)<>1 AND ISNULL(d.Del,0)<>1"
            ' The form is passed with the query; the code below reads AmalyaNo, SickName and
            ' ComNo, so it depends on this call filling them.
            OBJ.GetDataRowByQuery(Sql, Me)
            Dim Sql2 = "SELECT FORMAT(DocAlqema, 'n3') AS DocAlqema, * FROM TblAlamalyatHaraka a JOIN TblDoctor b ON a.DocNo =b.DocNo WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND a.AmalyaNo =" & OldAmalyaNo & " ORDER BY a.AmalyaNo DESC"
            ' MyDt is shared form state, replaced here with the doctor rows of this operation
            ' only. Doctors marked deleted are left out.
            MyDt = OBJ.GetDataTable(Sql2)
            GridControl1.DataSource = MyDt
            ' Runs only after the grid is bound to the new MyDt, so totals reflect the loaded
            ' doctor rows.
            UpdateOperationTotals()
            ' AmalyaNo is nonzero here only if the query found a row, so a missing or deleted
            ' operation leaves the status text untouched.
            If OBJ.ToDec(AmalyaNo.Text) <> 0 Then
                StatusLabel.Text = "العملية رقم " & OBJ.ToDec(AmalyaNo.Text) & " للمريض «" & SickName.Text.Trim() & "»؛ عدّل ثم «تخزين» (F10)."
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmAlamalyat.AmalyaNo_KeyDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub SickNo_DoubleClick(sender As Object, e As EventArgs) Handles SickNo.DoubleClick
        ' Zero, empty or non-numeric input ends the lookup without a message.
        Dim SickNo = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم مـلـف الحـالة...", "الـبـحـث عـن مـلـف", ""))
        If SickNo = 0 Then Exit Sub
        Dim SickDt As DataTable = OBJ.GetDataTable("SELECT * FROM TblSick WHERE ISNULL(Del,0)<>1 AND SickNo=" & SickNo)
        If SickDt.Rows.Count > 0 Then
            ' The checks run in order and stop at the first missing value: residence, mobile,
            ' mother's name, guarantor name, guarantor mobile. A phone stored as 0 or non-numeric
            ' counts as missing.
            If IsDBNull(SickDt.Rows(0).Item("SickPlace")) OrElse SickDt.Rows(0).Item("SickPlace") = "" Then
                XtraMessageBox.Show("الرجــاء التـأكـد مـن مـكان إقامة الـمـريــض", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            ElseIf IsDBNull(SickDt.Rows(0).Item("Mobile")) OrElse OBJ.ToDec(SickDt.Rows(0).Item("Mobile")) = 0 Then
                XtraMessageBox.Show("الرجــاء التـأكـد مـن رقـم هـاتــف الـمـريــض", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            ElseIf IsDBNull(SickDt.Rows(0).Item("MotherName")) OrElse SickDt.Rows(0).Item("MotherName") = "" Then
                XtraMessageBox.Show("الرجــاء التـأكـد مـن إدخـال اسـم الأم", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            ElseIf IsDBNull(SickDt.Rows(0).Item("KafilName")) OrElse SickDt.Rows(0).Item("KafilName") = "" Then
                XtraMessageBox.Show("الرجــاء التـأكـد مـن التـأكـد مـن إدخـال اسـم الـكـفـيـل", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            ElseIf IsDBNull(SickDt.Rows(0).Item("KafilMobile")) OrElse OBJ.ToDec(SickDt.Rows(0).Item("KafilMobile")) = 0 Then
                XtraMessageBox.Show("الرجــاء التـأكـد مـن رقـم هـاتــف الـكـفـيـل", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' Only a patient who passes every check is put in SickNo and loaded through
            ' SickNo_KeyDown.
            Me.SickNo.Text = SickNo
            SickNo_KeyDown(Nothing, Nothing)
            Exit Sub
        End If
        ' Reached only when no undeleted patient has that number.
        XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub
    ''' <summary>
    ''' A key press reloads from the current text only on Enter.
    ''' Other handlers call it with Nothing arguments.
    ''' </summary>
    Private Sub SickNo_KeyDown(sender As Object, e As KeyEventArgs) Handles SickNo.KeyDown
        Try
            If e IsNot Nothing AndAlso e.KeyCode <> Keys.Enter Then Exit Sub
            Dim OldSickNo = OBJ.ToDec(SickNo.Text)
            BtnNew_Click(Nothing, Nothing)
            SickNo.Text = ""
            SickName.Text = ""
            TreeID.Text = ""
            ComNo.Text = ""
            If OBJ.ToDec(OldSickNo) = 0 Then Exit Sub
            ' Fills the patient fields for the saved number. The next lines then look for the
            ' patient's newest admission that is not deleted and not closed by FileExit.
            OBJ.GetDataRowByQuery("SELECT SickNo, SickName, TreeID, ComNo FROM TblSick a WHERE SickNo=" & OldSickNo & " AND Del<>1", Me)
            ComNo.Text = OBJ.ToDec(ComNo.Text)
            EnterNo.Text = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) EnterNo FROM TblEwa WHERE SickNo=" & OldSickNo & " AND ISNULL(Del,0)<>1 AND ISNULL(FileExit,0)<>1 ORDER BY EnterNo DESC", "EnterNo"))
            ' With an open admission the load continues in EnterNo_KeyDown, which resets the form
            ' again and refills the patient through the admission. Without one the form is reset
            ' and the user is warned.
            If OBJ.ToDec(EnterNo.Text) <> 0 Then
                EnterNo_KeyDown(Nothing, Nothing)
            Else
                EnterNo.Text = ""
                BtnNew_Click(Nothing, Nothing)
                XtraMessageBox.Show("لا يـوجد ملف دخول مفتوح لهذا الحـالة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmAlamalyat.SickNo_KeyDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    Private Sub EnterNo_DoubleClick(sender As Object, e As EventArgs) Handles EnterNo.DoubleClick
        Dim EnterNo = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم مـلـف الـدخـول...", "الـبـحـث عـن مـلـف", ""))
        If EnterNo = 0 Then Exit Sub
        ' The number is only checked for existence here. All loading happens in EnterNo_KeyDown.
        If OBJ.CheckRecordExsist("SELECT EnterNo FROM TblEwa WHERE EnterNo=" & EnterNo & " AND Del<>1 ORDER BY EnterNo DESC") = True Then
            Me.EnterNo.Text = EnterNo
            EnterNo_KeyDown(Nothing, Nothing)
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم مـلـف الـدخـول", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
    Private Sub EnterNo_KeyDown(sender As Object, e As KeyEventArgs) Handles EnterNo.KeyDown
        Try
            If e IsNot Nothing AndAlso e.KeyCode <> Keys.Enter Then Exit Sub
            Dim OldEnterNo = OBJ.ToDec(EnterNo.Text)
            BtnNew_Click(Nothing, Nothing)
            SickNo.Text = ""
            SickName.Text = ""
            TreeID.Text = ""
            ComNo.Text = ""
            If OBJ.ToDec(OldEnterNo) = 0 Then Exit Sub
            ' The patient join is inner, so an admission whose patient is missing or deleted fills
            ' nothing. The department type and department joins are outer, so an admission without
            ' them still loads.
            Dim Sql = "SELECT a.EnterNo, a.SickNo, b.SickName, b.TreeID, ISNULL(b.ComNo,0) AS ComNo, a.EiadaTypeNo, c.EiadaTypeName, a.EiadaNo, d.EiadaName FROM TblEwa a JOIN TblSick b ON a.SickNo =b.SickNo LEFT JOIN TblEiadaType c ON a.EiadaTypeNo=c.EiadaTypeNo LEFT JOIN TblEiada d ON a.EiadaNo =d.EiadaNo WHERE ISNULL(b.Del,0)<>1 AND a.EnterNo =" & OldEnterNo & " AND ISNULL(a.Del,0)<>1"
            OBJ.GetDataRowByQuery(Sql, Me)
            ComNo.Text = OBJ.ToDec(ComNo.Text)
            ' An empty SaveDate is set to today's date in year-month-day form; an existing value
            ' is kept.
            If SaveDate.Text.Trim = "" Then SaveDate.Text = Format(Now.Date, "yyyy-MM-dd")
            If OBJ.ToDec(SickNo.Text) <> 0 Then
                StatusLabel.Text = "ملف الدخول رقم " & OBJ.ToDec(EnterNo.Text) & " للمريض «" & SickName.Text.Trim() & "»: اختر القسم والعملية وقيمتها ثم الأطباء."
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmAlamalyat.EnterNo_KeyDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub QaidID_DoubleClick(sender As Object, e As EventArgs) Handles QaidID.DoubleClick
        Dim QaidID = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم القـيـد...", "الـبـحـث عـن عملـيـة", ""))
        If QaidID = 0 Then Exit Sub
        ' Matches only rows whose Del is exactly 0. A found QaidID is turned into its operation
        ' number and loaded through AmalyaNo_KeyDown.
        Dim AmalyaNo = OBJ.ToDec(OBJ.GetValue("SELECT AmalyaNo FROM TblAlamalyat WHERE QaidID=" & OBJ.ToDec(QaidID) & " AND Del=0", "AmalyaNo"))
        If AmalyaNo <> 0 Then
            Me.AmalyaNo.Text = AmalyaNo
            AmalyaNo_KeyDown(Nothing, Nothing)
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـعـملـية", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub btn_search_amalya_Click(sender As Object, e As EventArgs) Handles btn_search_amalya.Click
        ' The search form is shown modally and read back afterwards; only a result that is not
        ' Nothing is pushed into AmalyaNo and loaded.
        FrmSearchAmalya.ShowDialog()
        If FrmSearchAmalya.AmalyaNo = Nothing Then Exit Sub
        Me.AmalyaNo.Text = FrmSearchAmalya.AmalyaNo
        AmalyaNo_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub btn_prev_Click(sender As Object, e As EventArgs) Handles btn_prev.Click
        If Not IsNothing(UserDr) Then
            If Not SilaPermissionEvaluator.CanExecute("hospital.editoperations.access", OBJ.ToDec(UserDr("ChEditAlamalyat")) <> 0) Then
                XtraMessageBox.Show(NoPermissionMessage, "الأمـأن", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        If Not IsNothing(UserDr) Then
            If Not SilaPermissionEvaluator.CanExecute("hospital.editoperations.access", OBJ.ToDec(UserDr("ChEditAlamalyat")) <> 0) Then
                XtraMessageBox.Show(NoPermissionMessage, "الأمـأن", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        ' With no current number, Prev jumps to the newest undeleted operation. Otherwise it picks
        ' the largest undeleted number below the current one: from 120, with 119 deleted, it lands
        ' on 118.
        Dim AmalyaNo = 0
        If OBJ.ToDec(Me.AmalyaNo.Text) = 0 Then
            AmalyaNo = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) AmalyaNo FROM TblAlamalyat WHERE Del<>1 ORDER BY AmalyaNo DESC", "AmalyaNo"))
        Else
            Dim Sql = "SELECT TOP(1) AmalyaNo FROM TblAlamalyat WHERE AmalyaNo<" & OBJ.ToDec(Me.AmalyaNo.Text) & " AND Del<>1 ORDER BY AmalyaNo DESC"
            AmalyaNo = OBJ.ToDec(OBJ.GetValue(Sql, "AmalyaNo"))
        End If
        ' Zero means no earlier operation exists, so the form stays as it is.
        If AmalyaNo = 0 Then Exit Sub
        Me.AmalyaNo.Text = AmalyaNo
        AmalyaNo_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub btn_next_Click(sender As Object, e As EventArgs) Handles btn_next.Click
        If Not IsNothing(UserDr) Then
            If Not SilaPermissionEvaluator.CanExecute("hospital.editoperations.access", OBJ.ToDec(UserDr("ChEditAlamalyat")) <> 0) Then
                XtraMessageBox.Show(NoPermissionMessage, "الأمـأن", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        ' Mirror of Prev. An empty number starts at the oldest undeleted operation; from 118, with
        ' 119 deleted, Next lands on 120. Zero means none is left.
        Dim AmalyaNo = 0
        If OBJ.ToDec(Me.AmalyaNo.Text) = 0 Then
            AmalyaNo = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) AmalyaNo FROM TblAlamalyat WHERE Del<>1 ORDER BY AmalyaNo", "AmalyaNo"))
        Else
            AmalyaNo = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) AmalyaNo FROM TblAlamalyat WHERE AmalyaNo>" & OBJ.ToDec(Me.AmalyaNo.Text) & " AND Del<>1 ORDER BY AmalyaNo", "AmalyaNo"))
        End If
        If AmalyaNo = 0 Then Exit Sub
        Me.AmalyaNo.Text = AmalyaNo
        AmalyaNo_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub enter_time_TextChanged(sender As Object, e As EventArgs) Handles enter_time.TextChanged
        Try
            ' Text that CDate cannot parse is ignored, so a partly typed time leaves
            ' txt_enter_time unchanged.
            txt_enter_time.Time = CDate(enter_time.Text)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub exit_time_TextChanged(sender As Object, e As EventArgs) Handles exit_time.TextChanged
        Try
            ' Same pattern as the entry time: unparseable text leaves txt_exit_time as it was.
            txt_exit_time.Time = CDate(exit_time.Text)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BtnSearchSick_Click(sender As Object, e As EventArgs) Handles BtnSearchSick.Click
        Using sick As New FrmMedicalAdmissions()
            sick.ConnectionString = MedicalClinicalSql.ConnectionString()
            sick.MinimizeBox = False
            ' Cancelling, or returning an admission number of zero or less, exits before anything
            ' on this form changes.
            If sick.ShowDialog(Me) <> DialogResult.OK OrElse sick.ReturnedEnterNo <= 0 Then
                Return
            End If

            EnterNo.Text = CStr(sick.ReturnedEnterNo)
        End Using
        ' Called after End Using, so the admissions dialog is disposed before the reload; by then
        ' its result is already in EnterNo.
        EnterNo_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub EiadaTypeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaTypeName.ButtonClick
        ' The delete button is marked first so the Click that follows can tell it apart, then it
        ' is handled as a Delete key press.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaTypeName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Delete))
            Exit Sub
        End If

        Dim Search As New FrmSearch
        Search.Query = "SELECT EiadaTypeNo AS i, EiadaTypeNo AS no, EiadaTypeName AS name FROM TblEiadaType"
        Search.GridView1.Columns.ColumnByName("colName").Caption = "نـوع الـقـسـم"
        Search.ShowDialog()
        ' Number and name are set together only when the search returns a number. Setting
        ' EiadaTypeNo triggers EiadaTypeNo_TextChanged, which clears the department.
        If Search.ReturnedNo <> Nothing Then
            Me.EiadaTypeNo.Text = Search.ReturnedNo
            EiadaTypeName.Text = Search.ReturnedName
        End If
    End Sub

    Private Sub EiadaTypeName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaTypeName.KeyDown
        ' In VB And binds tighter than Or, so this is (Enter with an empty name) or Up or Down;
        ' any of these opens the search.
        If e.KeyCode = Keys.Enter And EiadaTypeName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Backspace and Delete clear the name and number only when the editor is not in
            ' Standard text style; in Standard style the keys edit text as usual.
            If EiadaTypeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                EiadaTypeName.Text = "" : Me.EiadaTypeNo.Text = ""
            End If
        End If
    End Sub

    Private Sub EiadaTypeName_Click(sender As Object, e As EventArgs) Handles EiadaTypeName.Click
        ' A click opens the search only when ConsumeDeleteButtonClick returns False, pairing it
        ' with MarkDeleteButtonClick in the button handler. The editor must also not be in
        ' Standard style.
        If Not VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) AndAlso EiadaTypeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then EiadaTypeName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub EiadaTypeNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaTypeNo.TextChanged
        ' Any change of department type, by search, load or clear, drops the chosen department, so
        ' a department is never left paired with another type.
        Me.EiadaNo.Text = "" : Me.EiadaName.Text = ""
    End Sub

End Class
