' Code-behind for the admission screen. It prints the admission form, builds that report from the
' database, looks up patients and admissions by number, and opens the invoice and operations forms
' for the loaded admission. The patient and admission lookups share one path: each clears the form
' with BtnNew_Click, loads the record into the form's controls through OBJ.GetDataRowByQuery, and
' then takes a draft snapshot. The print handler compares against that snapshot through
' IsDraftDirty. Routines that call the key handlers directly pass Nothing for the key arguments,
' and the handlers treat that as Enter.
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen

Partial Public Class FrmSickEwa
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub btn_file_enter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_file_enter.Click
        Try
            'check permission
            If OBJ.ToDec(EnterNo.Text) = 0 Then
                StatusLabel.Text = "احفظ ملف الدخول أولًا (F10) ثم اطبع نموذجه."
                Exit Sub
            ElseIf Not IsNothing(UserDr) AndAlso Not SilaPermissionEvaluator.CanExecuteResource("hospital.admission", "Print", OBJ.ToDec(UserDr.Item("BarHospitalFileEnter")) <> 0) Then
                XtraMessageBox.Show("عذرًا... ليست لديك صلاحية طباعة هذا المستند.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf IsDraftDirty() AndAlso XtraMessageBox.Show("في ملف الدخول تعديلات غير محفوظة؛ هل تريد حفظها قبل طباعة النموذج؟", "نموذج الدخول", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' The report reads the saved rows, not the screen. Saving here puts unsaved edits
                ' on the form. If the user answers No, the last saved version is printed.
                BtnSave_Click(Nothing, Nothing)
            End If

            'create report document
            Dim report = BuildAdmissionFormReport(OBJ.ToDec(EnterNo.Text))
            ' A missing admission, a deleted one (Del=1), or one whose clinic or doctor row is
            ' missing all come back as Nothing.
            If report Is Nothing Then
                XtraMessageBox.Show("عذراً... مـلـف الـدخـول هـذا غـيـر مـوجـود, الرجاء التـأكـد مـن حـفـظ مـلف الـدخـول أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            'create doc source and show
            report.CreateDocument()
            FrmReport.docViewer.DocumentSource = report
            FrmReport.docViewer.Refresh()
            ' ShowDialog blocks, so the history entry is written only after the user closes the
            ' viewer. It is written whether or not anything was printed.
            FrmReport.ShowDialog()

            'set history
            SetUserHistory(0, OBJ.ToDec(EnterNo.Text), "طباعة كشف دخول", "طباعة كشف دخول رقم [ " & OBJ.ToDec(EnterNo.Text) & " ]  عند الساعة: " & Now & " ")

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSickEwa.btn_file_enter_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing when no row matches, and otherwise a report bound to the single admission
    ''' row and filled with its parameters. The argument goes through OBJ.ToDec before it is
    ''' concatenated into the SQL.
    ''' </summary>
    Friend Function BuildAdmissionFormReport(enterNoValue As Long) As Rpt_file_enter
        ' The inner joins on TblEiada and TblDoctor drop any admission missing one of them, so it
        ' is reported as not found. TblItem is left-joined, as in the screen load in
        ' EnterNo_KeyDown, so an admission without a room item can still be printed.
        Dim query = "SELECT e.ItemName, a.EnterNo, a.EnterDate, a.EnterTime, a.ExitDate, a.ExitTime, a.AlqesmName, " &
            "a.RoomNo, a.BedNo, a.Note, a.SaveDate AS FileSaveDate, a.SaveTime AS FileSaveTime, c.EiadaName, d.DocName, " &
            "b.SickNo, b.SickName, b.SickBarcode, b.BirthDate, b.Sex, b.SickPlace, b.Mobile, b.MotherName, b.KafilName, " &
            "(SELECT REPLACE(REPLACE(REPLACE(REPLACE(b.KafilMobile,'(',''),')',''),'-',''),' ','')) AS KafilMobile, " &
            "b.NatID, b.BloodGroup, b.ComNo, b.SickComID, " &
            "(SELECT ComName FROM TblCompany WHERE ComNo=b.ComNo) AS ComName " &
            "FROM TblEwa a " &
            "JOIN TblSick b ON a.SickNo =b.SickNo " &
            "JOIN TblEiada c ON a.EiadaNo =c.EiadaNo " &
            "JOIN TblDoctor d ON a.DocNo =d.DocNo " &
            "LEFT JOIN TblItem e ON a.ItemID=e.ItemID " &
            "WHERE a.EnterNo =" & OBJ.ToDec(enterNoValue) & " AND a.Del<>1"

        Dim ds = OBJ.GetDataTable(query)
        If ds.Rows.Count = 0 Then Return Nothing

        Dim rpt As New Rpt_file_enter
        VelratoReportBranding.ApplyFooter(rpt)
        rpt.DataSource = ds

        'set printer
        Dim p As New PrinterSettings() 'default printer
        ' A new PrinterSettings holds the system default printer, so the report targets that
        ' printer rather than one stored with the report.
        rpt.PrinterName = p.PrinterName

        'set patient age
        Dim query2 = "SELECT BirthDate FROM TblSick WHERE SickNo=" & OBJ.ToDec(ds.Rows(0).Item("SickNo"))
        ' BirthDate and AgeMonths are read from TblSick by the patient number of the first row.
        ' The age is worked out against today's date, not the admission date.
        Dim birthdate = OBJ.GetValue(query2, "BirthDate")
        Dim query3 = "SELECT AgeMonths FROM TblSick WHERE SickNo=" & OBJ.ToDec(ds.Rows(0).Item("SickNo"))
        Dim agemonths = OBJ.GetValue(query3, "AgeMonths")
        rpt.Parameters("age").Value = VelratoPatientAge.PrintParameter(birthdate, agemonths, Now.Date)

        'set com data
        If Not IsDBNull(ds.Rows(0).Item("ComNo")) AndAlso OBJ.ToDec(ds.Rows(0).Item("ComNo")) <> 0 Then
            ' The company details table is turned on only for a patient with a non-null, non-zero
            ' company number. Otherwise the table keeps the visibility the report layout gives it.
            rpt.TableComDetails.Visible = True
        End If

        'set user name
        Dim fullNameQuery = "SELECT TOP(1) UserName FROM TblUser WHERE UserNo=" & OBJ.ToDec(User)
        Dim fullName As String = OBJ.GetValue(fullNameQuery, "UserName")
        ' If the user table has no name for the current user, the raw User value is printed
        ' instead.
        rpt.Parameters("UserName").Value = If(fullName.Trim = "", User, fullName.Trim)

        'set hospital info
        rpt.Parameters("name1").Value = OBJ.GetValue("SELECT Titel AS name1 FROM TblInfo", "name1")
        rpt.Parameters("name2").Value = OBJ.GetValue("SELECT SubTitel AS name2 FROM TblInfo", "name2")
        rpt.Parameters("address").Value = OBJ.GetValue("SELECT Adress AS address FROM TblInfo", "address")
        Dim logoPath As String = OBJ.GetValue("SELECT ImagePath AS image_path FROM TblInfo", "image_path")
        ' The logo file name stored in TblInfo is resolved under the "rsc" folder beside the
        ' executable.
        rpt.PicLogo.ImageUrl = Application.StartupPath & "\rsc\" & logoPath

        Return rpt
    End Function

    Private Sub btn_file_exit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_file_exit.Click
        OpenDischargeDialog()
    End Sub

    ' ── تبديل حالة ملف الخروج تلقائيًا بتغيير تاريخ الخروج ────────────────
    Private Sub exit_date_EditValueChanged(sender As Object, e As EventArgs) Handles exit_date.EditValueChanged
        ' Clearing the exit date sets the discharge flag back to "0", and any date sets it to "1".
        ' SickNo_KeyDown only reopens admissions whose FileExit is not 1, so this flag decides
        ' whether the admission is picked up automatically later.
        If exit_date.Text = "" Then
            file_exit.Text = "0"
        Else
            file_exit.Text = "1"
        End If
    End Sub

    Private Sub alqesm_KeyDown(sender As Object, e As KeyEventArgs) Handles alqesm_name.KeyDown
        ' AddOrRemoveFromCmb returns an empty string on success. Any other text is shown as the
        ' failure detail.
        ERR = OBJ.AddOrRemoveFromCmb("TblAlqesm", "IDNumber", "AlqesmName", alqesm_name, e, True)
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSickEwa.alqesm_KeyDown", Me, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub SickNo_KeyDown(sender As Object, e As KeyEventArgs) Handles SickNo.KeyDown
        ' A Nothing key argument lets SickNo_DoubleClick trigger the lookup without a key press.
        If e Is Nothing OrElse e.KeyCode = Keys.Enter Then

            Try
                ' The number is captured before BtnNew_Click resets the form, because the reset
                ' would otherwise lose it.
                Dim SickNumber = OBJ.ToDec(SickNo.Text)
                BtnNew_Click(Nothing, Nothing)
                SickNo.Text = ""
                SickName.Text = ""
                sick_barcode.Text = ""
                TreeID.Text = ""
                ' With an empty or zero number the form simply stays cleared.
                If OBJ.ToDec(SickNumber) = 0 Then Exit Sub
                OBJ.GetDataRowByQuery("SELECT SickNo, SickBarcode, SickName, TreeID, ComNo FROM TblSick a WHERE SickNo=" & SickNumber & " AND Del<>1", Me)
                ' ComNo is normalised to a number after the row load, so a patient without a
                ' company shows 0 rather than blank.
                ComNo.Text = OBJ.ToDec(ComNo.Text)
                ' Picks the newest admission for this patient that is neither deleted nor
                ' discharged. If one exists, it is loaded through EnterNo_KeyDown.
                EnterNo.Text = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) EnterNo FROM TblEwa WHERE SickNo=" & SickNumber & " AND Del<>1 AND FileExit<>1 ORDER BY EnterNo DESC", "EnterNo"))
                If OBJ.ToDec(EnterNo.Text) <> 0 Then
                    EnterNo_KeyDown(Nothing, Nothing)
                Else
                    EnterNo.Text = ""
                    ' No open admission was found, so the screen is prepared for a new one. The
                    ' register list is bound for the patient, and the snapshot is taken after that
                    ' so the dirty check starts from this state.
                    BindRegister(CLng(SickNumber))
                    ' ── حدّ السجل كنسخة مسودة لاكتشاف أي تعديل لاحق ─────────────
                    TakeDraftSnapshot()
                    StatusLabel.Text = "ملف دخول جديد للمريض «" & SickName.Text.Trim & "»: اختر القسم والطبيب والغرفة والسرير، ثم التخزين (F10)."
                    EiadaTypeName.Select()
                End If

            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSickEwa.SickNo_KeyDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End Try

        End If
    End Sub

    Private Sub SickNo_DoubleClick(sender As Object, e As EventArgs) Handles SickNo.DoubleClick
        Dim x = OBJ.ToDec(DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال رقـم مـلـف الحـالة...", "الـبـحـث عـن مـلـف", ""))
        If Not x = 0 Then
            Dim dt = OBJ.GetDataTable("SELECT * FROM TblSick WHERE SickNo=" & x)
            If dt.Rows.Count > 0 Then
                ' When PatientDataComplete returns False, the lookup stops here and nothing is
                ' loaded.
                If PatientDataComplete(dt.Rows(0)) Then
                    SickNo.Text = x
                    SickNo_KeyDown(Nothing, Nothing)
                End If
            Else
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    Private Sub EnterNo_DoubleClick(sender As Object, e As EventArgs) Handles EnterNo.DoubleClick
        Dim x = OBJ.ToDec(DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال رقـم مـلـف الـدخـول...", "الـبـحـث عـن مـلـف", ""))
        If Not x = 0 Then
            ' Deleted admissions count as not found, so they cannot be opened through this dialog.
            If OBJ.CheckRecordExsist("SELECT EnterNo FROM TblEwa WHERE EnterNo=" & x & " AND Del<>1 ORDER BY EnterNo DESC") Then
                EnterNo.Text = x
                EnterNo_KeyDown(Nothing, Nothing)
            Else
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم مـلـف الـدخـول", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    Private Sub EnterNo_KeyDown(sender As Object, e As KeyEventArgs) Handles EnterNo.KeyDown
        If e Is Nothing OrElse e.KeyCode = Keys.Enter Then

            Try
                Dim EnterNumber = OBJ.ToDec(EnterNo.Text)
                ' As in SickNo_KeyDown, the number is read first because BtnNew_Click clears the
                ' form.
                BtnNew_Click(Nothing, Nothing)
                SickNo.Text = ""
                SickName.Text = ""
                sick_barcode.Text = ""
                TreeID.Text = ""
                If OBJ.ToDec(EnterNumber) = 0 Then Exit Sub
                Dim query = "SELECT f.ItemID, f.ItemName, * FROM TblEwa a JOIN TblSick b ON a.SickNo =b.SickNo JOIN TblEiadaType c ON a.EiadaTypeNo=c.EiadaTypeNo JOIN TblEiada d ON a.EiadaNo =d.EiadaNo JOIN TblDoctor e ON a.DocNo =e.DocNo LEFT JOIN TblItem f ON a.ItemID=f.ItemID WHERE a.EnterNo =" & EnterNumber & " AND a.Del<>1"
                ' أثناء تحميل البيانات، لا نريد أن تُعالج إشارة SelectedIndexChanged
                ' للغرفة/السرير/القسم أي شيء وتفسد الحالة المحفوظة (مثل إعادة حجز السرير المحفوظ).
                Skip_Event = True
                Try
                    ' The Finally block clears Skip_Event even if the load throws, so the
                    ' selection handlers are never left switched off.
                    OBJ.GetDataRowByQuery(query, Me)
                Finally
                    Skip_Event = False
                End Try
                ' تعبئة السرير من الغرف المتاحة بعد أن يُعرف معرّف الغرفة
                FillFreeBeds()
                ' The register list is bound only when no user row is loaded or the user is not a
                ' doctor. The patient number comes from the row just loaded into SickNo.
                If IsNothing(UserDr) OrElse UserDr.Item("IsDoctor") = 0 Then BindRegister(CLng(OBJ.ToDec(SickNo.Text)))
                ' ── حدّ السجل كنسخة مسودة لاكتشاف أي تعديل غير محفوظ ────────
                TakeDraftSnapshot()
                UpdateAdmissionStatusLine()

            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSickEwa.EnterNo_KeyDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End Try

        End If
    End Sub

    ''' <summary>
    ''' One handler serves two buttons. The sender's Name decides which one was pressed, so a call
    ''' with a sender that is not a SimpleButton does nothing.
    ''' </summary>
    Private Sub btn_sick_fatora_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_bad_fatora.Click, btn_sick_fatora.Click
        Dim btn = TryCast(sender, DevExpress.XtraEditors.SimpleButton)
        If Not IsNothing(btn) Then
            ' With automatic room invoicing on, the room button hands off to TryCreateRoomInvoice
            ' and skips the permission check and the manual invoice form below.
            If btn.Name = btn_bad_fatora.Name AndAlso HospitalInpatientSettings.AutoRoomInvoiceEnabled() Then
                HospitalAdmissionUi.TryCreateRoomInvoice(Me, CLng(OBJ.ToDec(EnterNo.Text)))
                UpdateAdmissionStatusLine()
                Exit Sub
            End If

            If Not IsNothing(UserDr) AndAlso UserDr.Item("BarHospitalKhedma") = 0 Then
                XtraMessageBox.Show("لـيـس لـديـك الـصـلاحـيـات الـلازمـة, للمـزيد مـن الـمـعلـومـات إتـصـل بـمـشـرف الـنـظـام", "الأمـأن", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' With no patient loaded, the handler ends silently.
            If Not OBJ.ToDec(SickNo.Text) = 0 Then
                If OBJ.ToDec(EnterNo.Text) = 0 Then
                    XtraMessageBox.Show("الرجــاء إخـتـيـار مـلف الـدخـول أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text)) Then
                    SplashScreenManager.ShowDefaultWaitForm()
                    ' Looks up the clinic type of the admission's clinic. If none is found, the
                    ' handler closes the wait form and stops without a message.
                    Dim query = "SELECT TOP(1) a.EiadaTypeNo, a.EiadaTypeName FROM TblEiadaType a JOIN TblEiada b ON a.EiadaTypeNo=b.EiadaTypeNo WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text)
                    Dim dt = OBJ.GetDataTable(query)
                    If dt.Rows.Count = 0 Then
                        SplashScreenManager.CloseDefaultWaitForm()
                        Exit Sub
                    Else
                        Dim new_sick_fatora = New FrmSickFatora()
                        'add admission data
                        If Not IsNothing(UserDr) AndAlso UserDr.Item("IsDoctor") = 0 AndAlso OBJ.ToDec(EiadaNo.Text) <> 0 Then
                            new_sick_fatora.SelectedEiadaTypeNo = dt.Rows(0).Item("EiadaTypeNo")
                            new_sick_fatora.SelectedEiadaNo = EiadaNo.Text
                            new_sick_fatora.SelectedDocNo = DocNo.Text
                            new_sick_fatora.SelectedEiadaTypeName = dt.Rows(0).Item("EiadaTypeName")
                            new_sick_fatora.SelectedEiadaName = EiadaName.Text
                            new_sick_fatora.SelectedDocName = DocName.Text
                            new_sick_fatora.SelectedEnterNo = OBJ.ToDec(EnterNo.Text)
                        End If

                        If btn.Name = btn_bad_fatora.Name Then
                            ' validate dates
                            If enter_date.Text = "" OrElse txt_enter_time.Text = "" OrElse exit_date.Text = "" OrElse txt_exit_time.Text = "" Then
                                SplashScreenManager.CloseDefaultWaitForm()
                                XtraMessageBox.Show("الرجــاء إدخال تاريخ ووقت الدخول والخروج أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If

                            ' build full datetime values (enter/exit)
                            Dim eDate = CDate(enter_date.EditValue).Date
                            Dim eTime = CDate(txt_enter_time.EditValue)
                            ' The date part of one control and the time part of the other are
                            ' combined into one moment. For example, a date of the 1st and a time
                            ' of 10:00 give the 1st at 10:00.
                            Dim entryDT As DateTime = eDate.Add(eTime.TimeOfDay)

                            Dim xDate = CDate(exit_date.EditValue).Date
                            Dim xTime = CDate(txt_exit_time.EditValue)
                            Dim exitDT As DateTime = xDate.Add(xTime.TimeOfDay)

                            If exitDT < entryDT Then
                                SplashScreenManager.CloseDefaultWaitForm()
                                XtraMessageBox.Show("وقت/تاريخ الخروج أقل من الدخول", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If

                            Dim nights = exitDT - entryDT
                            ' Any part of a day is billed as a full day. For example, entry on the
                            ' 1st at 10:00 and exit on the 3rd at 09:00 is 47 hours, or 1.96 days,
                            ' which rounds up to 2. An exit at 11:00 instead is 2.04 days and
                            ' rounds up to 3. Equal times give 0.
                            Dim totalDays As Integer = CInt(Math.Ceiling(nights.TotalDays))

                            ' The room's item ID and the day count become the item and quantity
                            ' passed to the invoice form.
                            Dim fatoraRoomId As Long = OBJ.ToDec(ItemID.Text)
                            Dim fatoraRoomKmia As Integer = totalDays


                            new_sick_fatora.RoomId = fatoraRoomId
                            new_sick_fatora.RoomKmia = fatoraRoomKmia

                        End If


                        new_sick_fatora.SelectedSickNo = OBJ.ToDec(SickNo.Text)
                        new_sick_fatora.MinimizeBox = False
                        ' SelectedSickNo is always set, so the invoice form opens for the patient
                        ' even when the admission fields above were skipped.
                        new_sick_fatora.ShowDialog()
                    End If
                Else
                    XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        End If
    End Sub

    Private Sub btn_alamalyat_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_alamalyat.Click
        'check permission
        If Not IsNothing(UserDr) AndAlso UserDr.Item("BarHospitalAmalyaHaraka") = 0 Then
            XtraMessageBox.Show("لـيـس لـديـك الـصـلاحـيـات الـلازمـة, للمـزيد مـن الـمـعلـومـات إتـصـل بـمـشـرف الـنـظـام", "الأمـأن", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If OBJ.ToDec(EnterNo.Text) <> 0 Then
            If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text)) Then
                ' For patients under the outside-clinic tree, add_tree_num is called before the
                ' operations form opens.
                If TreeID.Text = TreeDr("TreeID_HospitalOutsideEiada") Then
                    add_tree_num()
                End If
                SplashScreenManager.ShowDefaultWaitForm()
                Dim new_Form = New FrmAlamalyat()
                new_Form.EnterNo.Text = OBJ.ToDec(EnterNo.Text)
                new_Form.SickNo.Text = OBJ.ToDec(SickNo.Text)
                new_Form.TreeID.Text = TreeID.Text
                new_Form.SickName.Text = SickName.Text
                new_Form.ComNo.Text = OBJ.ToDec(ComNo.Text)
                new_Form.EiadaTypeNo.Text = OBJ.ToDec(EiadaTypeNo.Text)
                new_Form.EiadaTypeName.Text = EiadaTypeName.Text
                new_Form.EiadaNo.Text = OBJ.ToDec(EiadaNo.Text)
                new_Form.EiadaName.Text = EiadaName.Text
                new_Form.MinimizeBox = False
                ' Show(Me) opens the operations form modeless but owned by this screen, so the
                ' admission screen stays usable.
                new_Form.Show(Me)
            Else
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            ' With no admission selected, the operations form opens with none of the patient or
            ' clinic fields filled.
            SplashScreenManager.ShowDefaultWaitForm()
            Dim new_Form = New FrmAlamalyat()
            new_Form.MinimizeBox = False
            new_Form.Show(Me)
        End If
    End Sub

End Class
