' Validates and saves a new patient record or edits an existing one on the FrmSick form. Both
' handlers run the same chain of checks: birth date, sex, private or company type, a mobile of at
' least ten characters with an accepted prefix, and kafil name and mobile given together. Each
' stops at the first failure with a warning and usually focuses the offending field. Saving
' allocates a number in TblSickNo before inserting TblSick under it, while editing updates both
' tables and may rename the linked TblTree node. Both then either open the company card or reload
' the form through BuildSickLoadQuery, with Skip_Fill_Grid set True around the grid refresh.
Imports DevExpress.XtraEditors

Partial Public Class FrmSick
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Inserts a new patient after validation, or reloads the existing patient when the number or
    ''' exact name already matches.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click

        ' When the name group is hidden, the four-part name and SickName checks are skipped by
        ' jumping to UI, so only the shared checks below apply.
        If Not Grp_name.Visible Then
            GoTo UI
        End If

        ' Each name part must have at least three characters after trimming, so "Al" is rejected.
        ' The length test already covers the empty case.
        If name_1.Text.Trim = "" Or name_1.Text.Trim.Length < 3 Then
            XtraMessageBox.Show("الرجــاء إدخــال الاســم الأول للحـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            name_1.Select()
            name_1.SelectAll()
            Exit Sub
        End If

        If name_2.Text.Trim = "" Or name_2.Text.Trim.Length < 3 Then
            XtraMessageBox.Show("الرجــاء إدخــال اسـم الأب للحـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            name_2.Select()
            name_2.SelectAll()
            Exit Sub
        End If

        If name_3.Text.Trim = "" Or name_3.Text.Trim.Length < 3 Then
            XtraMessageBox.Show("الرجــاء إدخــال اسـم الـجـد للحـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            name_3.Select()
            name_3.SelectAll()
            Exit Sub
        End If

        If name_4.Text.Trim = "" Or name_4.Text.Trim.Length < 3 Then
            XtraMessageBox.Show("الرجــاء إدخــال لـقـب الحـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            name_4.Select()
            name_4.SelectAll()
            Exit Sub
        End If

        ' SickName is checked apart from the four parts, and only for emptiness.
        If SickName.Text.Trim = "" Then
            XtraMessageBox.Show("الرجــاء إدخــال اســم الحـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            SickName.Select()
            SickName.SelectAll()
            Exit Sub
        End If
UI:
        ' The birth date must be set and strictly earlier than today, so today's date is rejected.
        ' Focus goes to age_yer rather than to the date editor.
        If IsNothing(BirthDate.EditValue) OrElse BirthDate.EditValue >= Now.Date Then
            XtraMessageBox.Show("الرجــاء التـأكـد مـن تـاريـخ مـيلاد الحـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            age_yer.Select()
            age_yer.SelectAll()
            Exit Sub
        End If

        If Sex.SelectedIndex = -1 Then
            XtraMessageBox.Show("الرجــاء التـأكـد مـن إخـتـيـار الـجـنـس", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Sex.Select()
            Sex.SelectAll()
            Exit Sub
        End If

        ' At least one of ChPrivate or ChCompany must be checked.
        If ChPrivate.Checked = False And ChCompany.Checked = False Then
            XtraMessageBox.Show("الرجــاء التـأكـد مـن إخـتـيـار نـوع المعاملة خــاص أو شـركـة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        '---------------------------

        Dim CleanMobileNumber As String = Mobile.Text.Trim.Replace("(", "")
        ' Parentheses, hyphens and spaces are removed, so "(091) 234-5678" becomes "0912345678"
        ' before the prefix and length tests.
        CleanMobileNumber = CleanMobileNumber.Replace(")", "")
        CleanMobileNumber = CleanMobileNumber.Replace("-", "")
        CleanMobileNumber = CleanMobileNumber.Trim.Replace(" ", "")
        ' Only these five prefixes are accepted.
        Dim IsCorrectMobileNumber As Boolean = (CleanMobileNumber.StartsWith("091")) Or
                    (CleanMobileNumber.StartsWith("092")) Or
                    (CleanMobileNumber.StartsWith("093")) Or
                    (CleanMobileNumber.StartsWith("094")) Or
                    (CleanMobileNumber.StartsWith("095"))


        ' This overrides the prefix result. An empty string, a value Val reads as zero, or fewer
        ' than ten characters all fail, so "091234567" (nine characters) is rejected despite its
        ' valid prefix.
        If (CleanMobileNumber.Trim = "") Or (Val(CleanMobileNumber) = 0) Or (CleanMobileNumber.Length < 10) Then
            IsCorrectMobileNumber = False
        End If

        If Not IsCorrectMobileNumber Then
            XtraMessageBox.Show("الرجــاء التـأكـد مـن رقـم هـاتــف الـمـريــض", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Mobile.Select()
            Mobile.SelectAll()
            Exit Sub
        End If
        '-------
        Dim CleanKafilMobileNumber As String = KafilMobile.Text.Trim.Replace("(", "")
        CleanKafilMobileNumber = CleanKafilMobileNumber.Replace(")", "")
        CleanKafilMobileNumber = CleanKafilMobileNumber.Replace("-", "")
        CleanKafilMobileNumber = CleanKafilMobileNumber.Trim.Replace(" ", "")
        Select Case True
            ' Select Case True runs the case whose expression is True, and the comma lists two
            ' alternatives. A kafil name with a mobile Val reads as zero fails, and so does a
            ' mobile without a name. Both empty passes.
            Case KafilName.Text <> "" And Val(CleanKafilMobileNumber) = 0, KafilName.Text = "" And Val(CleanKafilMobileNumber) <> 0
                XtraMessageBox.Show("الرجــاء التـأكـد مـن بــيـانـات الـكـفـيـل", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                KafilName.Select()
                KafilName.SelectAll()
                Exit Sub
        End Select

        Dim IsCorrectKafilMobileNumber As Boolean = (CleanKafilMobileNumber.StartsWith("091")) Or
                    (CleanKafilMobileNumber.StartsWith("092")) Or
                    (CleanKafilMobileNumber.StartsWith("093")) Or
                    (CleanKafilMobileNumber.StartsWith("094")) Or
                    (CleanKafilMobileNumber.StartsWith("095"))

        ' The kafil mobile is judged by the same rules as the patient's mobile.
        If (CleanKafilMobileNumber.Trim = "") Or (Val(CleanKafilMobileNumber) = 0) Or (CleanKafilMobileNumber.Length < 10) Then
            IsCorrectKafilMobileNumber = False
        End If

        ' The kafil mobile is enforced only when a kafil name was entered.
        If KafilName.Text <> "" Then
            If Not IsCorrectKafilMobileNumber Then
                XtraMessageBox.Show("الرجــاء التـأكـد مـن رقـم هـاتــف الـكـفـيـل", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                KafilMobile.Select()
                KafilMobile.SelectAll()
                Exit Sub
            End If
        End If

        ' A nonzero EmpID forces the company option on before the row is written.
        If OBJ.ToDec(EmpID.Text, Nothing) <> 0 Then ChCompany.Checked = True

        ' Single quotes are doubled because the name is concatenated into the SQL text.
        Dim SafeSickName = SickName.Text.Trim.Replace("'", "''")
        ' Any non-deleted row matching the typed number or the exact name sends control to the
        ' Else branch, which reloads that patient instead of inserting.
        Dim FindSickSql = "SELECT SickNo FROM TblSick WHERE Del<>1 AND ( SickNo=" & OBJ.ToDec(SickNo.Text, Nothing) &
                " OR SickName=N'" & SafeSickName & "' OR Mobile=N'" & SafeSickName & "')"
        Dim FoundSick = OBJ.GetDataTable(FindSickSql)
        If FoundSick.Rows.Count = 0 Then
            ' This is a substring match, so an existing "Ali Omar" blocks a new "Ali". It runs
            ' before the TblSickNo insert, so a rejection here inserts no row.
            If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickName LIKE N'%" & VelratoSqlText.EscapeLikeText(SickName.Text.Trim) & "%' AND Del<>1") Then
                XtraMessageBox.Show("اســم الحـالة مـوجـود مـسـبـقـاً, الرجــاء التأكـد", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' The TblSickNo row is inserted first. Its number is read back below as the highest
            ' SickNo saved by this user.
            ERR = OBJ.AddFieldRow("TblSickNo", New Dictionary(Of String, Object) From
                        {{"SaveUser", User},
                        {"SaveDate", Format(Now, "yyyy-MM-dd")},
                        {"SaveTime", Format(Now, "HH:mm:ss")},
                        {"Del", 0}})
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSick.BtnSave_Click", Me, MessageBoxIcon.Warning)
                Exit Sub
            End If
            SickNo.Text = OBJ.GetMaxID("TblSickNo", "SickNo", "WHERE SaveUser=" & User & "")
            ' The barcode is the number followed by the birth year, so number 1250 born in 1990
            ' gives "12501990".
            SickBarcode.Text = SickNo.Text & CDate(BirthDate.EditValue).Year

            ' A zero number stops the save before anything is written to TblSick.
            If (OBJ.ToDec(SickNo.Text, Nothing) = 0) Then
                XtraMessageBox.Show("خـطـأ فـي حـفـظ بـيـانـات الحـالة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' The form is passed after SickNo and SickBarcode are set, so the new number and
            ' barcode are already on its controls.
            ERR = OBJ.AddNewRowByTableName("TblSick", Me, False, Nothing)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSick.BtnSave_Click", Me, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' The save stamps and Del=0 are then written directly to the new TblSick row by
            ' SickNo.
            Dim Update_Del As String = "UPDATE TblSick SET SaveUser=" & User & ", SaveDate='" & Format(Now, "yyyy-MM-dd") & "', SaveTime='" & Format(Now, "HH:mm:ss") & "', Del=0 WHERE SickNo=" & OBJ.ToDec(SickNo.Text, Nothing)
            OBJ.SqlCommand(Update_Del, False)
            SetUserHistory(0, OBJ.ToDec(SickNo.Text, Nothing), "إضافة مريض", "إضافة مريض [ " & OBJ.ToDec(SickNo.Text, Nothing) & " - " & SickName.Text.Trim & " ]  عند الساعة: " & Now & " ")
        Else
            ' The matching number is put into SickNo, and SickNo_KeyDown is called with Nothing
            ' arguments to load that patient before the warning.
            SickNo.Text = OBJ.ToDec(FoundSick.Rows(0).Item("SickNo"), Nothing)
            SickNo_KeyDown(Nothing, Nothing)
            XtraMessageBox.Show("عـذراً... رقـم الـمـلـف مـوجـود مـسـبـقـاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Company patients under the TreeID_HospitalOutsideEiada tree go on to
        ' btn_company_card_Click. Others are reloaded from the database, and an empty search is
        ' queued while Skip_Fill_Grid is True.
        If ChCompany.Checked AndAlso TreeID.Text = TreeDr("TreeID_HospitalOutsideEiada") Then
            btn_company_card_Click(Nothing, Nothing)
        Else
            Dim SqlText = BuildSickLoadQuery(OBJ.ToDec(SickNo.Text, Nothing))

            OBJ.GetDataRowByQuery(SqlText, Me)
            Skip_Fill_Grid = True
            QueueSickSearch("")
        End If
        ' After the save SickName is locked and Edit disabled. Hiding the name group makes the
        ' next save skip the name-part checks.
        Skip_Fill_Grid = False
        SickName.ReadOnly = True

        BtnSave.Enabled = True
        btn_edit.Enabled = False
        Grp_name.Visible = False
    End Sub
    ''' <summary>
    ''' SickName is unlocked and Save swapped for Edit only on a real click, since e is Nothing when
    ''' called from code, and only while the name is locked.
    ''' </summary>
    Private Sub btn_allow_edit_Click(sender As Object, e As EventArgs) Handles btn_allow_edit.Click
        If Not IsNothing(e) Then
            If SickName.ReadOnly = True Then
                SickName.ReadOnly = False
                BtnSave.Enabled = False
                btn_edit.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Updates an existing patient after permission and field checks. When e is Nothing, the call
    ''' came from code and prompts are suppressed.
    ''' </summary>
    Private Sub btn_edit_Click(sender As Object, e As EventArgs) Handles btn_edit.Click
        ' User 0 bypasses the ChEditSick permission check. Any other user with ChEditSick equal to
        ' 0 is refused.
        If User <> 0 AndAlso UserDr("ChEditSick") = 0 Then
            Dim Msg As String = "لـيـس لـديـك الـصلاحـيـات اللازمـة لـتـنـفـيـذ هـذا الإجـراء"
            ' Both branches leave the method, but the message appears only when called from a
            ' click.
            If Not IsNothing(e) Then XtraMessageBox.Show(Msg, "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning) Else Exit Sub
            Exit Sub
        End If

        ' Editing checks SickName only and never the four name parts.
        If SickName.Text.Trim = "" Then
            XtraMessageBox.Show("الرجــاء إدخــال اســم الحـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            SickName.Select()
            SickName.SelectAll()
            Exit Sub
        End If
        If IsNothing(BirthDate.EditValue) OrElse BirthDate.EditValue >= Now.Date Then
            XtraMessageBox.Show("الرجــاء التـأكـد مـن تـاريـخ مـيلاد الحـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            age_yer.Select()
            age_yer.SelectAll()
            Exit Sub
        End If
        If Sex.SelectedIndex = -1 Then
            XtraMessageBox.Show("الرجــاء التـأكـد مـن إخـتـيـار الـجـنـس", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Sex.Select()
            Sex.SelectAll()
            Exit Sub
        End If

        If ChPrivate.Checked = False And ChCompany.Checked = False Then
            XtraMessageBox.Show("الرجــاء التـأكـد مـن إخـتـيـار نـوع المعاملة خــاص أو شـركـة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        '---------------------------

        Dim CleanMobileNumber As String = Mobile.Text.Trim.Replace("(", "")
        CleanMobileNumber = CleanMobileNumber.Replace(")", "")
        CleanMobileNumber = CleanMobileNumber.Replace("-", "")
        CleanMobileNumber = CleanMobileNumber.Trim.Replace(" ", "")
        Dim IsCorrectMobileNumber As Boolean = (CleanMobileNumber.StartsWith("091")) Or
                    (CleanMobileNumber.StartsWith("092")) Or
                    (CleanMobileNumber.StartsWith("093")) Or
                    (CleanMobileNumber.StartsWith("094")) Or
                    (CleanMobileNumber.StartsWith("095"))


        If (CleanMobileNumber.Trim = "") Or (Val(CleanMobileNumber) = 0) Or (CleanMobileNumber.Length < 10) Then
            IsCorrectMobileNumber = False
        End If

        If Not IsCorrectMobileNumber Then
            XtraMessageBox.Show("الرجــاء التـأكـد مـن رقـم هـاتــف الـمـريــض", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Mobile.Select()
            Mobile.SelectAll()
            Exit Sub
        End If
        '-------
        Dim CleanKafilMobileNumber As String = KafilMobile.Text.Trim.Replace("(", "")
        CleanKafilMobileNumber = CleanKafilMobileNumber.Replace(")", "")
        CleanKafilMobileNumber = CleanKafilMobileNumber.Replace("-", "")
        CleanKafilMobileNumber = CleanKafilMobileNumber.Trim.Replace(" ", "")

        Select Case True
            ' The kafil name and mobile must be given together, with the same rules as in
            ' BtnSave_Click.
            Case KafilName.Text <> "" And Val(CleanKafilMobileNumber) = 0, KafilName.Text = "" And Val(CleanKafilMobileNumber) <> 0
                XtraMessageBox.Show("الرجــاء التـأكـد مـن بــيـانـات الـكـفـيـل", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                KafilName.Select()
                KafilName.SelectAll()
                Exit Sub
        End Select

        Dim IsCorrectKafilMobileNumber As Boolean = (CleanKafilMobileNumber.StartsWith("091")) Or
                    (CleanKafilMobileNumber.StartsWith("092")) Or
                    (CleanKafilMobileNumber.StartsWith("093")) Or
                    (CleanKafilMobileNumber.StartsWith("094")) Or
                    (CleanKafilMobileNumber.StartsWith("095"))

        ' True when the kafil mobile fails any test: it is empty, reads as zero, is shorter than
        ' ten characters, or lacks an accepted prefix.
        Dim IsCorrectPartnerMobileNumber_2 As Boolean = (CleanKafilMobileNumber.Trim = "") Or (Val(CleanKafilMobileNumber) = 0) Or (CleanKafilMobileNumber.Length < 10) Or Not IsCorrectKafilMobileNumber

        If KafilName.Text <> "" Then
            If IsCorrectPartnerMobileNumber_2 Then
                XtraMessageBox.Show("الرجــاء التـأكـد مـن رقـم هـاتــف الـكـفـيـل", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                KafilMobile.Select()
                KafilMobile.SelectAll()
                Exit Sub
            End If
        End If

        If OBJ.ToDec(EmpID.Text, Nothing) <> 0 Then ChCompany.Checked = True

        ' The patient must exist and not be deleted. ISNULL treats a null Del as not deleted.
        If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text, Nothing) & " AND ISNULL(Del,0)<>1") Then
            ' The Yes/No confirmation is shown only for a click, with No as the default button.
            If Not IsNothing(e) Then
                Dim SelectedItem As DialogResult = XtraMessageBox.Show("هل تريد تأكـيــد التعديل ؟", "تأكيد التعديل", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                If SelectedItem = DialogResult.No Then Exit Sub
            End If

            Dim Update_TblSickNo As New Dictionary(Of String, Object)
            Update_TblSickNo.Add("EditUser", User)
            Update_TblSickNo.Add("EditDate", Format(Now, "yyyy-MM-dd"))
            Update_TblSickNo.Add("EditTime", Format(Now, "HH:mm:ss"))
            ' The TblSickNo edit stamps are written first. A failure stops before TblSick is
            ' touched.
            ERR = OBJ.UpdateFieldRow("TblSickNo", "SickNo", OBJ.ToDec(SickNo.Text, Nothing), Update_TblSickNo, False)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSick.btn_edit_Click", Me, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' TblSick is updated from the form's controls. The stamp statement built next runs
            ' only if this update returned no error.
            ERR = OBJ.UpdateRowByTableName("TblSick", "SickNo", OBJ.ToDec(SickNo.Text, Nothing), Me, False, False, Nothing)
            Dim Update_Del As String = "UPDATE TblSick SET EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "' WHERE SickNo=" & OBJ.ToDec(SickNo.Text, Nothing)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSick.btn_edit_Click", Me, MessageBoxIcon.Warning)
                Exit Sub
            End If
            OBJ.SqlCommand(Update_Del, False)

            ' The linked tree node is renamed to the new patient name, except when TreeID is the
            ' TreeID_HospitalOutsideEiada node.
            If OBJ.ToDec(TreeID.Text, Nothing) <> TreeDr("TreeID_HospitalOutsideEiada") Then
                Dim UpdateTree As New Dictionary(Of String, Object)

                UpdateTree.Add("TreeName", SickName.Text.Trim)
                ERR = OBJ.UpdateFieldRow("TblTree", "TreeID", OBJ.ToDec(TreeID.Text, Nothing), UpdateTree, False)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSick.btn_edit_Click", Me, MessageBoxIcon.Warning)
                    Exit Sub
                End If

            End If

        Else
            XtraMessageBox.Show("عـذراً... هـذه الحـالة غـيـر مـوجـود", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Unlike the save path, this opens the company card when company is checked and EmpID is
        ' zero. Otherwise the form is reloaded and the grid shows the latest 50 non-deleted
        ' patients.
        If ChCompany.Checked AndAlso OBJ.ToDec(EmpID.Text, Nothing) = 0 Then
            btn_company_card_Click(Nothing, Nothing)
        Else
            Dim SqlText = BuildSickLoadQuery(OBJ.ToDec(SickNo.Text, Nothing))
            OBJ.GetDataRowByQuery(SqlText, Me)
            Skip_Fill_Grid = True
            OBJ.FillDataGrid(GridControl1, "Select TOP(50) a.SickNo,a.SickName,a.Mobile,a.BirthDate,a.SickPlace,a.SaveDate FROM TblSick a JOIN TblSickNo b On a.SickNo =b.SickNo WHERE a.Del<>1 ORDER BY a.SickNo DESC", False)
            Skip_Fill_Grid = False
        End If
        ' Both Save and Edit end up disabled after an edit. The history entry is written after the
        ' reload, using the number and name now on the form.
        SickName.ReadOnly = True
        BtnSave.Enabled = False
        btn_edit.Enabled = False
        SetUserHistory(0, OBJ.ToDec(SickNo.Text, Nothing), "تعديل مريض", "تعديل مريض [ " & OBJ.ToDec(SickNo.Text, Nothing) & " - " & SickName.Text.Trim & " ]  عند الساعة: " & Now & " ")
    End Sub
End Class
