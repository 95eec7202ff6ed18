' Handles the admission form's receipt issuing, the reloading of an admission from the grid, and
' the lookup pickers for clinic type, clinic, doctor, room with bed, and shelter section. Most
' lookups follow the same trio: ButtonClick opens FrmSearch or the room picker and copies the
' returned number and name into paired controls, KeyDown reopens it on Up/Down or Enter on an
' empty field and clears the pair on Back/Delete, and Click opens it when the editor is not in
' Standard text style. Selections cascade: clinic type filters clinics, clinic filters doctors,
' and TextChanged handlers clear dependent fields unless Skip_Event is set. Delete-button presses
' are marked in ButtonClick and consumed in Click, so one press clears a field without also
' reopening its picker.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI

Partial Public Class FrmSickEwa
    Inherits DevExpress.XtraEditors.XtraForm

    ' ===============================================================================================
    Private Sub btn_esal_qabd_Click(sender As Object, e As EventArgs) Handles btn_esal_qabd.Click
        ' The permission check runs only when a user row is loaded; without UserDr it is skipped
        ' and the receipt flow continues, while a BarEsalQabd value of 0 stops it with a warning.
        If IsNothing(UserDr) = False Then
            If UserDr("BarEsalQabd") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If
        ' A zero patient number ends the handler with no message, whereas a zero admission number
        ' gets a warning.
        If OBJ.ToDec(SickNo.Text) = 0 Then
            Exit Sub
        End If
        If OBJ.ToDec(EnterNo.Text) = 0 Then
            XtraMessageBox.Show("الرجــاء إخـتـيـار مـلف الـدخـول أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The patient number must match a TblSick row before the receipt form opens; the number
        ' goes through OBJ.ToDec before being joined into the query.
        If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text)) = True Then
            ' When the current tree ID equals the TreeID_HospitalOutsideEiada value held in
            ' TreeDr, add_tree_num runs before the receipt form is built.
            If TreeID.Text = TreeDr("TreeID_HospitalOutsideEiada") Then
                add_tree_num()
            End If
            Dim frm As FrmEsal
            frm = New FrmEsal()
            frm.Name = "إيـصـال قـبـض"
            frm.Text = "إيـصـال قـبـض"
            ' FrmEsal is configured entirely through these properties before ShowDialog; the
            ' admission number and tree ID are taken from this form, and ShowDialog(Me) opens it
            ' modally with this form as owner.
            frm.FormType_Number = 8
            frm.MinimizeBox = False
            frm.IsHospitalEsal = True 'اصدار ايصال استقبال
            frm.SelectedEnterNo = OBJ.ToDec(EnterNo.Text)
            frm.TempTreeID = OBJ.ToDec(TreeID.Text)
            frm.ShowDialog(Me)
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If


    End Sub
    ' ===============================================================================================
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            ' Rows with no admission number are ignored.
            If GridView1.GetFocusedRowCellValue(colEnterNo) = Nothing Then
                Exit Sub
            End If
            Dim NewEnterNo = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colEnterNo))
            ' The admission is loaded by calling EnterNo_KeyDown directly with Nothing arguments,
            ' the same direct-call style used for the other handlers here.
            EnterNo.Text = NewEnterNo
            EnterNo_KeyDown(Nothing, Nothing)
            If IsNothing(UserDr) = False Then
                ' For doctor users (IsDoctor = 1) the double-click also runs the invoice button
                ' handler and then BtnNew, in that order.
                If UserDr("IsDoctor") = 1 Then
                    btn_sick_fatora_Click(Nothing, Nothing)
                    BtnNew_Click(Nothing, Nothing)
                End If
            End If
        Catch ex As Exception
            ' Any exception from the whole chain is reported through FrmVelratoErrorDetails with
            ' this method's name as context instead of propagating.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSickEwa.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    ' ===============================================================================================
    Private Sub EiadaTypeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaTypeName.ButtonClick

        ' The editor's delete button is treated as a Delete key press; MarkDeleteButtonClick
        ' records it so the Click event that follows can skip reopening the picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaTypeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim frm As New FrmSearch
        ' FrmSearch reads columns aliased i, no and name; a ReturnedNo of 0 means nothing was
        ' picked, so both fields keep their values.
        frm.Query = "SELECT EiadaTypeNo AS i, EiadaTypeNo AS no, EiadaTypeName AS name FROM TblEiadaType"
        frm.GridView1.Columns.ColumnByName("colName").Caption = "نـوع الـقـسـم"
        frm.ShowDialog()
        If frm.ReturnedNo <> 0 Then
            EiadaTypeNo.Text = frm.ReturnedNo
            EiadaTypeName.Text = frm.ReturnedName
        End If
    End Sub

    Private Sub EiadaTypeName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaTypeName.KeyDown
        ' Enter opens the picker only when the field is empty, so Enter on a filled field does
        ' nothing here; Up and Down always open it.
        If (e.KeyCode = Keys.Enter And EiadaTypeName.Text.Trim() = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Key clearing applies only when the editor is not in Standard text style; in Standard
            ' mode Back and Delete edit the text as usual.
            If EiadaTypeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                EiadaTypeName.Text = ""
                EiadaTypeNo.Text = ""
            End If
        End If
    End Sub

    Private Sub EiadaTypeName_Click(sender As Object, e As EventArgs) Handles EiadaTypeName.Click

        ' Returns early when this click came from the delete button already handled in
        ' ButtonClick.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        If EiadaTypeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub EiadaTypeNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaTypeNo.TextChanged
        ' A new clinic type invalidates the clinic and doctor chosen under it; setting Skip_Event
        ' suppresses the clearing so the fields can be filled together without wiping each other.
        If Skip_Event = False Then
            EiadaName.Text = ""
            EiadaNo.Text = ""
            DocName.Text = ""
            DocNo.Text = ""
        End If
    End Sub


    ' ===============================================================================================
    Private Sub EiadaName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' Without a clinic type there is nothing to filter clinics by, so the picker stays closed.
        If OBJ.ToDec(EiadaTypeNo.Text) = 0 Then
            Exit Sub
        End If
        Dim frm As New FrmSearch
        frm.Query = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada WHERE EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text)
        frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـقـسـم"
        frm.ShowDialog()
        If frm.ReturnedNo <> 0 Then
            EiadaNo.Text = frm.ReturnedNo
            EiadaName.Text = frm.ReturnedName
            ' The shelter section name defaults to the chosen clinic name only while it is still
            ' blank; an existing value is kept.
            If alqesm_name.Text.Trim = "" Then
                alqesm_name.Text = frm.ReturnedName
            End If
        End If
    End Sub

    Private Sub EiadaName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaName.KeyDown
        If (e.KeyCode = Keys.Enter And EiadaName.Text.Trim() = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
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
            Exit Sub
        End If

        If EiadaName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            EiadaName_ButtonClick(Nothing, Nothing)
        End If
    End Sub


    Private Sub EiadaNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaNo.TextChanged
        ' A new clinic clears only the doctor; the clinic type stays as it is.
        If Skip_Event = False Then
            DocNo.Text = ""
            DocName.Text = ""
        End If
    End Sub

    ' ===============================================================================================
    Private Sub DocName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DocName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            DocName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' Doctors are listed only through TblDocEiada links for the selected clinic, so a clinic
        ' with no linked doctors gives an empty picker.
        If OBJ.ToDec(EiadaNo.Text) = 0 Then
            Exit Sub
        End If
        Dim frm As New FrmSearch
        frm.Query = "SELECT a.DocNo AS i, a.DocNo AS no, b.DocName AS name FROM TblDocEiada a JOIN TblDoctor b ON a.DocNo =b.DocNo WHERE a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text)
        frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـطـبـيـب"
        frm.ShowDialog()
        If frm.ReturnedNo <> 0 Then
            DocNo.Text = frm.ReturnedNo
            DocName.Text = frm.ReturnedName
        End If
    End Sub

    Private Sub DocName_KeyDown(sender As Object, e As KeyEventArgs) Handles DocName.KeyDown
        If (e.KeyCode = Keys.Enter And DocName.Text.Trim() = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            DocName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If DocName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                DocName.Text = ""
                DocNo.Text = ""
            End If
        End If
    End Sub

    Private Sub DocName_Click(sender As Object, e As EventArgs) Handles DocName.Click

        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        If DocName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            DocName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ' ===============================================================================================
    Private Sub ItemName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ItemName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' A read-only room field cannot be changed, so the picker never opens.
        If ItemName.ReadOnly = True Then
            Exit Sub
        End If

        Dim skw = ItemName.Text.Trim
        ' FrmHospitalRoom in PickerMode returns the chosen room; a ReturnedRoomID of 0 means
        ' nothing was chosen and leaves the room and bed fields untouched.
        Dim picker = New FrmHospitalRoom() With {.PickerMode = True}
        picker.MinimizeBox = False
        picker.ShowDialog()

        If picker.ReturnedRoomID = 0 Then Exit Sub

        ItemID.Text = picker.ReturnedRoomID
        ItemName.Text = picker.ReturnedRoomName
        room_no.Text = picker.ReturnedRoomNo

        ' ReturnedRoomCount separates a full room from one with no beds: with a count of 4 and no
        ' free beds the warning shows, with a count of 0 and no free beds nothing is shown.
        Dim roomNo = OBJ.ToDec(picker.ReturnedRoomCount)
        ItemName.Text.Trim()

        bed_no.Properties.Items.Clear()

        ' The bed list is rebuilt from AdmissionRoomChargeService.ReadFreeBeds, keyed by the room
        ' ID and the current admission number.
        For Each item In AdmissionRoomChargeService.ReadFreeBeds(MedicalClinicalSql.ConnectionString(), OBJ.ToDec(ItemID.Text), OBJ.ToDec(EnterNo.Text))
            bed_no.Properties.Items.Add(item)
        Next

        If bed_no.Properties.Items.Count = 0 AndAlso roomNo > 0 Then
            XtraMessageBox.Show("كل أسرة هذه الغرفة مشغولة الآن؛ اختر غرفة أخرى.", "الغرفة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' A bed kept from a previous room, or typed in, is cleared when it is not among the free
        ' beds of the newly chosen room.
        If bed_no.Text.Trim <> "" AndAlso bed_no.Properties.Items.Contains(bed_no.Text.Trim) = False Then
            bed_no.Text = ""
        End If

        If bed_no.Properties.Items.Count > 0 Then
            ' The status line reports the free-bed count, and focus moves to the bed box only when
            ' no bed has been chosen yet.
            StatusLabel.Text = "الغرفة «" & ItemName.Text.Trim() & "»: الأسرّة الشاغرة " & bed_no.Properties.Items.Count & "؛ اختر السرير."
            If bed_no.Text.Trim = "" Then bed_no.Select()
        End If
    End Sub

    Private Sub ItemName_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemName.KeyDown
        If (e.KeyCode = Keys.Enter And ItemName.Text.Trim() = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ItemName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If ItemName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                ' Clearing the room name also clears ItemID, while room_no and the bed list keep
                ' their values.
                ItemName.Text = ""
                ItemID.Text = ""
            End If
        End If
    End Sub

    Private Sub ItemName_Click(sender As Object, e As EventArgs) Handles ItemName.Click

        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        If ItemName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ItemName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ' ===============================================================================================
    Private Sub alqesm_name_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles alqesm_name.ButtonClick
        ' The shelter picker needs a clinic chosen, although its query lists every TblAlqesm row
        ' without filtering by clinic.
        If OBJ.ToDec(EiadaNo.Text) = 0 Then
            Exit Sub
        End If
        Dim frm As New FrmSearch
        frm.Query = "SELECT IDNumber AS i, IDNumber AS no, AlqesmName AS name FROM TblAlqesm a "
        frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم قـسـم الإيـواء"
        frm.ShowDialog()
        If frm.ReturnedNo <> 0 Then

            ' Only the name is stored, since this picker has no paired number field.
            alqesm_name.Text = frm.ReturnedName
        End If
    End Sub

    Private Sub alqesm_name_KeyDown(sender As Object, e As KeyEventArgs) Handles alqesm_name.KeyDown
        If (e.KeyCode = Keys.Enter And alqesm_name.Text.Trim() = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            alqesm_name_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If alqesm_name.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                ' Back and Delete clear just the name because no number field backs it.
                alqesm_name.Text = ""
            End If
        End If
    End Sub

    Private Sub alqesm_name_Click(sender As Object, e As EventArgs) Handles alqesm_name.Click
        ' Unlike the other pickers, this Click does not check for a consumed delete-button press.
        If alqesm_name.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            alqesm_name_ButtonClick(Nothing, Nothing)
        End If
    End Sub
    ' ===============================================================================================
    Private Sub BtnSearchSick_Click(sender As Object, e As EventArgs) Handles BtnSearchSick.Click
        ' HospitalPatientPickerUi.Pick is seeded with the typed name; a result of 0 means nothing
        ' was chosen.
        Dim chosen = HospitalPatientPickerUi.Pick(Me, SickName.Text.Trim(), True)
        If chosen = 0 Then Exit Sub
        Dim CheckSickDT As DataTable = OBJ.GetDataTable("SELECT * FROM TblSick WHERE SickNo=" & chosen)
        If CheckSickDT.Rows.Count > 0 Then
            ' PatientDataComplete decides whether the found patient may be loaded; when it returns
            ' False the file is not opened.
            If Not PatientDataComplete(CheckSickDT.Rows(0)) Then
                Exit Sub
            End If
        Else
            XtraMessageBox.Show("عـذراً... هـذه الحـالة غـيـر مـوجــود", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Setting SickNo and then calling SickNo_KeyDown loads the patient the same way as typing
        ' the number.
        SickNo.Text = chosen
        SickNo_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub enter_time_TextChanged(sender As Object, e As EventArgs) Handles enter_time.TextChanged
        Try
            ' The text time is copied into the time editor; text that does not convert throws, the
            ' exception is swallowed, and the editor keeps its previous time.
            txt_enter_time.Time = enter_time.Text
        Catch ex As Exception

        End Try
    End Sub

    Private Sub exit_time_TextChanged(sender As Object, e As EventArgs) Handles exit_time.TextChanged
        Try
            ' Same as the entry time: unconvertible text leaves the exit time editor unchanged.
            txt_exit_time.Time = exit_time.Text
        Catch ex As Exception

        End Try
    End Sub


    Private Sub note_KeyPress(sender As Object, e As KeyPressEventArgs) Handles note.KeyPress
        ' Enter in an empty note, or one holding only the fixed placeholder text, moves focus to
        ' the next control; clearing KeyChar swallows the key so no line break is added.
        If e.KeyChar = vbCr AndAlso (note.Text.Trim() = "" Or note.Text.Trim() = "بدون") Then
            e.KeyChar = ""
            SelectNextControl(ActiveControl, True, True, True, True)
        End If
    End Sub


End Class
