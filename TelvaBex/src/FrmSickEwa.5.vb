' Manages one hospital admission file on this form: saving a new or edited admission,
' soft-deleting it, resetting the form for a new file, and printing a filtered list of admissions.
' Save and delete first check the user's permission on the "hospital.admission" resource. They
' then validate the form fields and write to TblEwa through OBJ helpers, stamping the audit user,
' date and time columns with separate UPDATE statements. After a successful save the room charge
' unit is stamped, the register is rebound for the patient, and a draft snapshot is taken, so
' IsDraftDirty compares later edits against the saved state. Handlers called in code with a
' Nothing event argument skip their confirmation prompts, which lets delete reuse the new-file
' reset.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPdfViewer.Printing
Imports DevExpress.XtraReports.UI
Imports EloamDllDemo

Partial Public Class FrmSickEwa
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' An empty EnterNo means a new admission; any other value means an edit of that admission
    ''' number. Validation stops at the first failing rule with a message, and nothing is written.
    ''' Callers may pass Nothing for e to save without the edit confirmation and without the
    ''' WhatsApp offer.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try
            'صلاحيات المستند
            If Not IsNothing(UserDr) Then
                ' The permission action uses the same new-versus-edit test as further down: Create
                ' when EnterNo is blank, Edit otherwise, with the user's BarHospitalFileEnter flag
                ' as the third argument. When UserDr is Nothing, this block does no permission
                ' check.
                If EnterNo.Text.Trim = "" Then
                    If Not SilaPermissionEvaluator.CanExecuteResource(
                        "hospital.admission", "Create",
                        OBJ.ToDec(UserDr("BarHospitalFileEnter")) <> 0) Then
                        XtraMessageBox.Show("عذرًا... ليست لديك صلاحية إنشاء هذا المستند.",
                            "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                Else
                    If Not SilaPermissionEvaluator.CanExecuteResource(
                        "hospital.admission", "Edit",
                        OBJ.ToDec(UserDr("BarHospitalFileEnter")) <> 0) Then
                        XtraMessageBox.Show("عذرًا... ليست لديك صلاحية تعديل هذا المستند.",
                            "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                End If
            End If
            ' Each required code goes through OBJ.ToDec, so a blank value and a zero value both
            ' fail the check.
            If OBJ.ToDec(SickNo.Text) = 0 Then
                XtraMessageBox.Show("عـذراً... يـجــب إخـتـيـار الحـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            If OBJ.ToDec(EiadaNo.Text) = 0 Then
                XtraMessageBox.Show("عـذراً... يـجــب إخـتـيـار الـقـسـم أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            If OBJ.ToDec(DocNo.Text) = 0 Then
                XtraMessageBox.Show("عـذراً... يـجــب إخـتـيـار الـطـبـيـب أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            If OBJ.ToDec(ItemID.Text) = 0 Then
                XtraMessageBox.Show("عـذراً... يـجــب إخـتـيـار الـحـجرة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            If alqesm_name.Text.Trim = "" Then
                XtraMessageBox.Show("عـذراً... يـجــب إخـتـيـار الـقـسـم أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            If bed_no.Text.Trim = "" Then
                XtraMessageBox.Show("عـذراً... يـجــب إدخـال رقـم الـسـريـر أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            ' The bed-occupancy check is skipped when file_exit is "1", so a file marked as exited
            ' can be saved even if its bed is now taken. The current EnterNo is passed along with
            ' the room and the bed.
            If file_exit.Text <> "1" AndAlso AdmissionRoomChargeService.IsBedTaken(
                    MedicalClinicalSql.ConnectionString(),
                    OBJ.ToDec(ItemID.Text),
                    bed_no.Text,
                    OBJ.ToDec(EnterNo.Text)) Then
                XtraMessageBox.Show("عـذراً... هذا السرير مشغول بمريض آخر في ملف دخول مفتوح؛ اختر سريرًا شاغرًا.",
                    "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            ' Confirms that the selected patient exists and is not soft-deleted (a NULL Del counts
            ' as 0) before anything is written.
            If Not OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text) & " AND ISNULL(Del,0)<>1") Then
                XtraMessageBox.Show("عـذراً... هـذه الحـالة غـيـر مـوجــود", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' Every save writes the row as not deleted. The hidden time fields are refreshed from
            ' the time editors in 24-hour HH:mm:ss form.
            del.Text = "0"
            enter_time.Text = Format(txt_enter_time.Time, "HH:mm:ss")
            exit_time.Text = Format(txt_exit_time.Time, "HH:mm:ss")

            Dim structureChanged As Boolean = False
            Dim eventMessage As String

            If EnterNo.Text.Trim = "" Then
                ' Only one open admission per patient is allowed. The newest row for this SickNo
                ' that is neither deleted nor exited blocks the insert, and its number appears in
                ' the message. A zero from ToDec means no open file was found.
                Dim strsql As String = "SELECT TOP(1) EnterNo FROM TblEwa WHERE SickNo=" & OBJ.ToDec(SickNo.Text) & " AND Del<>1 AND FileExit<>1 ORDER BY EnterNo DESC"
                Dim oldF = OBJ.ToDec(OBJ.GetValue(strsql, "EnterNo"))
                If oldF <> 0 Then
                    XtraMessageBox.Show("عـذراً... يـوجـد مـلـف دخـول بـرقـم : [ " & oldF & " ] مـفـتـوح مـسـبـقـاً لـهذا الحـالة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' Audit fields are filled before the insert, so the controls passed with Me hold
                ' them. The save stamps and the edit stamps start out equal on a new file.
                SaveUser.Text = User
                EditUser.Text = User
                SaveDate.Text = Format(Now, "yyyy-MM-dd")
                SaveTime.Text = Format(Now, "HH:mm:ss")
                EditDate.Text = Format(Now, "yyyy-MM-dd")
                EditTime.Text = Format(Now, "HH:mm:ss")
                ' Inserts the TblEwa row from the form and returns either the new EnterNo identity
                ' or an error message. A non-empty error stops the save before the identity is
                ' copied back.
                Dim identityAdmission = OBJ.AddNewRowByTableNameWithIdentityCached("TblEwa", "EnterNo", OBJ.ToDec(User), Me, 0, 0)
                ERR = identityAdmission.ErrorMessage
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSickEwa.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
                    Exit Sub
                Else
                    EnterNo.Text = identityAdmission.Identity
                    ' Writes the save audit columns again on the new row, using the current time,
                    ' and sets Del to 0 by the new EnterNo.
                    Dim sql As String = "UPDATE TblEwa SET SaveUser=" & User & ", SaveDate='" & Format(Now, "yyyy-MM-dd") & "', SaveTime='" & Format(Now, "HH:mm:ss") & "', Del=0 WHERE EnterNo=" & OBJ.ToDec(EnterNo.Text)
                    OBJ.SqlCommand(sql, False)
                    If OBJ.ToDec(EnterNo.Text) = 0 Then
                        XtraMessageBox.Show("خطأ في حفظ مـلـف الدخـول ", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    ' Marks this save as a newly created file; only this path can lead to the
                    ' WhatsApp offer below.
                    structureChanged = True
                End If
            Else
                EditUser.Text = User
                EditDate.Text = Format(Now, "yyyy-MM-dd")
                EditTime.Text = Format(Now, "HH:mm:ss")
                ' The "confirm edit?" prompt defaults to No and appears only for saves started by
                ' the user. A call with e = Nothing updates without asking.
                If Not IsNothing(e) Then
                    If XtraMessageBox.Show("هل تريد تأكـيــد التعديل ؟", "تأكيد التعديل", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If
                ' The edit audit UPDATE runs only when the row update returned no error, so a
                ' failed update leaves EditUser, EditDate and EditTime unchanged.
                ERR = OBJ.UpdateRowByTableName("TblEwa", "EnterNo", OBJ.ToDec(EnterNo.Text), Me, False, False, Nothing)
                If ERR = "" Then
                    Dim sql As String = "UPDATE TblEwa SET EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "' WHERE EnterNo=" & OBJ.ToDec(EnterNo.Text)
                    OBJ.SqlCommand(sql, False)
                End If

                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSickEwa.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            ' These steps run after both inserts and edits, in this order: stamp the charge unit
            ' on the saved row, reload the patient's register, snapshot the form so it counts as
            ' unchanged, then log the event with the admission number and the patient name.
            StampRoomChargeUnit()
            BindRegister(OBJ.ToDec(SickNo.Text))
            TakeDraftSnapshot()
            eventMessage = "حفظ ملف دخول رقم [ " & OBJ.ToDec(EnterNo.Text) & " ] للحالة [ " & SickName.Text.Trim & " ]  عند الساعة: " & Now & " "
            SetUserHistory(0, OBJ.ToDec(EnterNo.Text), "حفظ ملف دخول", eventMessage)
            UpdateAdmissionStatusLine()
            ' Example: a new file saved from the button has structureChanged True and a
            ' non-Nothing e, so the WhatsApp offer appears. An edit, or a new file saved with e =
            ' Nothing, skips it.
            If structureChanged AndAlso e IsNot Nothing Then
                OfferAdmissionWhatsApp(OBJ.ToDec(EnterNo.Text))
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.",
                ex, "FrmSickEwa.BtnSave_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>يختم نوع وحدة قياس الإقامة على الملف حسب نوع عناية الحجرة</summary>
    Private Sub StampRoomChargeUnit()
        Try
            ' Both ids must be positive. An unsaved file, or a file with no chosen room, leaves
            ' the row untouched.
            Dim roomItemId As Long = OBJ.ToDec(ItemID.Text)
            Dim admissionNo As Long = OBJ.ToDec(EnterNo.Text)
            If roomItemId <= 0 OrElse admissionNo <= 0 Then Return
            ' The UPDATE is guarded in SQL so it runs only when TblEwa.RoomChargeUnit, the TblItem
            ' table and TblItem.RoomCareType all exist. A room whose care type is NULL is stamped
            ' 0, and any error is swallowed, so the save itself is not reported as failed.
            OBJ.SqlCommand(
                "IF COL_LENGTH(N'dbo.TblEwa',N'RoomChargeUnit') IS NOT NULL " &
                "AND OBJECT_ID(N'dbo.TblItem',N'U') IS NOT NULL " &
                "AND COL_LENGTH(N'dbo.TblItem',N'RoomCareType') IS NOT NULL " &
                "UPDATE TblEwa SET RoomChargeUnit=(SELECT ISNULL(RoomCareType,0) FROM TblItem WHERE ItemID=" & roomItemId &
                ") WHERE EnterNo=" & admissionNo, False)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by setting Del=1 with delete and edit audit stamps instead of removing the row. The
    ''' open-file check, the existence check and the printed list in this form all exclude Del=1.
    ''' </summary>
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        Try

            ' With no loaded file (EnterNo zero or blank), the handler returns without any
            ' message.
            If OBJ.ToDec(EnterNo.Text) = 0 Then Exit Sub
            'صلاحيات المستند
            If Not IsNothing(UserDr) Then
                If Not SilaPermissionEvaluator.CanExecuteResource(
                    "hospital.admission", "Delete",
                    OBJ.ToDec(UserDr("BarHospitalFileEnter")) <> 0) Then
                    XtraMessageBox.Show("عذرًا... ليست لديك صلاحية حذف هذا المستند.",
                        "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
            End If
            If Not OBJ.CheckRecordExsist("SELECT * FROM TblEwa WHERE EnterNo=" & OBJ.ToDec(EnterNo.Text) & " AND ISNULL(Del,0)<>1") Then
                XtraMessageBox.Show("عـذراً... هـذا الـمـلـف غـيـر مـوجــود", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' As with save, the prompt defaults to No and is skipped when the handler is called
            ' with e = Nothing.
            If Not IsNothing(e) Then
                If XtraMessageBox.Show("هل تريد تأكـيــد الـحـذف ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End If

            Dim sql As String = "UPDATE TblEwa SET EditUser=" & User & ", DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "', EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "', Del=1 WHERE EnterNo=" & OBJ.ToDec(EnterNo.Text)
            ERR = OBJ.SqlCommand(sql, False)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSickEwa.BtnDelete_Click", Me, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Dim eventMessage As String = "حذف ملف دخول رقم [ " & OBJ.ToDec(EnterNo.Text) & " ] للحالة [ " & SickName.Text.Trim & " ]  عند الساعة: " & Now & " "
            SetUserHistory(0, OBJ.ToDec(EnterNo.Text), "حذف ملف دخول", eventMessage)

            ' Resets the form through the new-file handler with e = Nothing, so no unsaved-changes
            ' question appears after the delete.
            BtnNew_Click(Nothing, Nothing)
            Exit Sub

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.",
                ex, "FrmSickEwa.BtnDelete_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Resets the form to a blank admission dated now. With e = Nothing, as after a delete, the
    ''' unsaved-changes question is skipped.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        Try
            If Not IsNothing(e) AndAlso IsDraftDirty() Then
                If XtraMessageBox.Show("في ملف الدخول تعديلات غير محفوظة؛ تجاهلها وبدء ملف جديد؟", "ملف جديد",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    Return
                End If
            End If
            ' And binds tighter than OrElse here. The patient fields and the register are cleared
            ' when the user is a doctor, or when no department is set and the reset came from the
            ' button. Example: a non-doctor pressing New with a department selected skips this
            ' block.
            If Not IsNothing(UserDr) AndAlso UserDr("IsDoctor") = 1 OrElse EiadaNo.Text.Trim = "" And (Not IsNothing(e)) Then
                SickNo.Text = ""
                SickName.Text = ""
                sick_barcode.Text = ""
                TreeID.Text = ""
                BindRegister(0)
            End If
            ' After the general clear, the bed list and the status fields get explicit defaults:
            ' not deleted, not exited, entry date and time set to now, exit date and time empty.
            OBJ.ClearControls(Me, "CLEAR")
            bed_no.Properties.Items.Clear()
            del.Text = "0"
            file_exit.Text = "0"
            enter_date.Text = Format(Now.Date, "yyyy-MM-dd")
            enter_time.Text = Format(Now, "HH:mm:ss")
            exit_date.Text = ""
            exit_time.Text = ""
            ' The exit time editor is set to DateTime.MinValue to match the emptied exit date and
            ' exit time.
            txt_exit_time.Time = DateTime.MinValue
            BtnSearchSick.Select()
            Skip_Event = False
            ' The snapshot is taken after the defaults are set, so the fresh blank form is not
            ' reported as dirty.
            TakeDraftSnapshot()
            UpdateAdmissionStatusLine()
            Exit Sub
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.",
                ex, "FrmSickEwa.BtnNew_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Prints a list of admissions, not the single file. The search dialog supplies an optional
    ''' date range, and the form's current department and doctor narrow the list further.
    ''' </summary>
    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim FrmSearchReportObj As New FrmSearchReport
        FrmSearchReportObj.ShowDialog()
        ' Cancelling the dialog (DoSearch False) disposes it and prints nothing. The date values
        ' are read before the dialog is disposed.
        If FrmSearchReportObj.DoSearch = False Then
            FrmSearchReportObj.Dispose()
            Return
        End If
        Dim from_dateObj = FrmSearchReportObj.FromDate.EditValue
        Dim to_dateObj = FrmSearchReportObj.ToDate.EditValue
        FrmSearchReportObj.Dispose()
        Dim WhereStr As String = ""
        ' The date filter is added only when a start date is chosen, and a missing end date
        ' becomes today. For example, a start date with no end date gives EnterDate BETWEEN the
        ' start date AND today's date.
        If from_dateObj <> Nothing Then
            If to_dateObj = Nothing Then to_dateObj = Now.Date
            WhereStr = " AND EnterDate BETWEEN '" & Format(CDate(from_dateObj), "yyyy-MM-dd") & "' AND '" & Format(CDate(to_dateObj), "yyyy-MM-dd") & "'"
        End If

        ' The department and doctor filters come from the open file's fields, not from the dialog,
        ' so any non-zero value on the form narrows the list.
        If OBJ.ToDec(EiadaNo.Text) <> 0 Then WhereStr = WhereStr & " AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text)
        If OBJ.ToDec(DocNo.Text) <> 0 Then WhereStr = WhereStr & " AND a.DocNo =" & OBJ.ToDec(DocNo.Text)
        Dim sql As String = "SELECT a.EnterNo, b.SickName, c.EiadaName, d.DocName, a.Note, a.EnterDate, a.ExitDate FROM TblEwa a JOIN TblSick b ON a.SickNo =b.SickNo JOIN TblEiada c ON a.EiadaNo =c.EiadaNo JOIN TblDoctor d ON a.DocNo =d.DocNo WHERE a.Del<>1 " & WhereStr & " ORDER BY a.EnterNo DESC"
        Dim tbl As DataTable = OBJ.GetDataTable(sql)
        Dim rpt As New Rpt_KashfEwa
        VelratoReportBranding.ApplyFooter(rpt)
        rpt.DataSource = tbl
        ' The report title mentions the range only when a start date was given, which matches
        ' whether the date filter was applied.
        If from_dateObj = Nothing Then
            rpt.Parameters("titel").Value = "كشف بحالات الإيـواء"
        Else
            rpt.Parameters("titel").Value = "كشف بحالات الإيـواء من تاريخ: " & Format(CDate(from_dateObj), "yyyy-MM-dd") & " إلي تاريخ: " & Format(CDate(to_dateObj), "yyyy-MM-dd")
        End If

        rpt.Parameters("UserName").Value = User
        rpt.CreateDocument()
        FrmReport.docViewer.DocumentSource = rpt
        FrmReport.docViewer.Refresh()
        FrmReport.ShowDialog()
        ' The print is logged against the current EnterNo, which ToDec turns into 0 when no file
        ' is loaded.
        SetUserHistory(0, OBJ.ToDec(EnterNo.Text), "طباعة ملف دخول", "طباعة ملف دخول رقم [ " & OBJ.ToDec(EnterNo.Text) & " ]  عند الساعة: " & Now & " ")
        ' When the list was narrowed by the form's department or doctor, the status line tells the
        ' user to start a new file (F1) and then print (F12) to list all departments.
        If OBJ.ToDec(EiadaNo.Text) <> 0 OrElse OBJ.ToDec(DocNo.Text) <> 0 Then
            StatusLabel.Text = "كشف الإيواء مُرشّح بالقسم والطبيب الظاهرين في الملف؛ لكشف كل الأقسام ابدأ ملفًا جديدًا (F1) ثم F12."
        End If
        Exit Sub
    End Sub

End Class
