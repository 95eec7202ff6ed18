' Saves a hospital service invoice from the form. It writes a TblKhedma header and its service
' lines in TblFatoraHaraka. For billable visit types it also writes a receipt number and a journal
' header, then calls save_qaid. SaveInvoiceCore first checks the patient, department, payment and
' review window, then branches on FatoraID: zero reserves a number and inserts, while non-zero
' re-checks the stored shift, receipt, settlement split and journal review inside a financial
' scope before updating. Both branches replace the lines by delete and re-insert, then publish
' through MedicalSaveScope, log user history and complete the admission room charge.
Imports DevExpress.Spreadsheet
Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs the whole save. Most failures show a message and Exit Sub, but an error from a line
    ''' insert is thrown out of this method instead. Passing e as Nothing marks a silent call: it
    ''' skips the card-number prompt and the edit confirmation, and several permission and lock
    ''' refusals then exit without explaining.
    ''' </summary>
    Private Sub SaveInvoiceCore(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Set only in the update branch from the financial lock evaluation, then read by
        ' BlocksEditingForUser to decide whether this user may change the invoice.
        Dim medicalVisitState As VelratoHospitalFinancialLock.LockResult

        ' MyDay holds SQL text, not a day. EsalDate receives the SaveDate that query returns, and
        ' the review-window check is skipped when it comes back empty.
        Dim MyDay As Object
        Dim EsalDate As String
        ' Filled after a successful save with the text that SetUserHistory records.
        Dim HistoryNote As Object
        ' An invoice raised from a clinical follow-up must belong to the same admission. When the
        ' encounter has an EnterNo, it must equal the form's EnterNo. For example, encounter
        ' EnterNo 9 against form EnterNo 12 is refused, while encounter EnterNo 0 skips the
        ' comparison.
        If OBJ.ToDec(SourceEncounterID.Text, vbNullString) > 0 Then
            Try
                ' The encounter context is loaded with the patient number too, so the same
                ' encounter ID under a different SickNo is resolved against that patient.
                Dim sourceVisit = GeneralHistoryPhysicalService.LoadContext(MedicalClinicalSql.ConnectionString(), CLng(OBJ.ToDec(SourceEncounterID.Text, vbNullString)), CLng(OBJ.ToDec(SickNo.Text, vbNullString)))
                If sourceVisit.EnterNo > 0 AndAlso sourceVisit.EnterNo <> CLng(OBJ.ToDec(EnterNo.Text, vbNullString)) Then
                    Throw New InvalidOperationException("الدخول لا يطابق المتابعة التي طلبت الخدمات.")
                End If

                ' The association with the encounter is kept in TblKhedma.SourceEncounterID, so a
                ' database without that column cannot hold it. The stale schema is reported before
                ' the save is refused.
                If Not MedicalClinicalSql.ColumnExists("TblKhedma", "SourceEncounterID") Then
                    VelratoStartupSchemaGate.ReportStaleSchema(MedicalClinicalSql.ConnectionString())
                    Throw New InvalidOperationException("قاعدة البيانات تحتاج تحديثًا لحفظ ارتباط الفاتورة بالمتابعة. أغلق البرنامج وافتحه من جديد ليتم التحديث.")
                End If
            Catch ex As Exception
                ' Both checks throw so their messages reach this one handler, which shows them
                ' with the exception details and stops before anything has been written.
                FrmVelratoErrorDetails.ShowFailureWithSeverity(VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات."), ex, "FrmSickFatora.SaveInvoiceCore", Me, ex.Message, MessageBoxIcon.Exclamation, "")
                Exit Sub
            End Try
        End If

        ' Header validation is a single ElseIf chain, so only the first failing rule is reported.
        ' The rules are: patient chosen, patient row present in TblSick, card not stopped
        ' (StopCard = 1), period filled, and department chosen. Only when all of them pass does
        ' the Else branch continue.
        If OBJ.ToDec(SickNo.Text, vbNullString) = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("الرجــاء إخـتـيـار حـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        ElseIf OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text, vbNullString)) = False Then
            DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... هـذه الحـالة غـيـر مـوجــود", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        ElseIf OBJ.ToDec(OBJ.GetValue("SELECT StopCard FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text, vbNullString), "StopCard"), vbNullString) = 1 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... تم إيقاف التعامل مع هـذه الحـالة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        ElseIf VisitFatra.Text.Trim = "" Then
            DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... يـجــب إخـتـيـار الـفـتـرة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        ElseIf OBJ.ToDec(EiadaNo.Text, vbNullString) = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... يـجــب إخـتـيـار الـقـسـم أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Else
            ' Visit receipts need a doctor. The check also fires when fat_info still holds
            ' esal_visit from a loaded record, even though fat_info is reassigned from
            ' Is_Visit_Esal further down.
            If Is_Visit_Esal = True OrElse fat_info.Text = "esal_visit" Then
                If OBJ.ToDec(DocNo.Text, vbNullString) = 0 Then : DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... يـجــب إخـتـيـار الـطـبـيـب أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If

            ' A negative SelectedIndex means no payment method has been chosen.
            If PayMethod.SelectedIndex < 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... يـجــب إخـتـيـار طريقـة الدفع أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' At least one of the private and company boxes must be ticked; having both ticked
            ' passes this check.
            If Not ch_private.Checked And Not ch_company.Checked Then
                DevExpress.XtraEditors.XtraMessageBox.Show("الرجــاء التـأكـد مـن إخـتـيـار نـوع المعاملة خــاص أو شـركـة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' Pay method 2 requires the card operation number named in the prompt. A silent call
            ' skips this step.
            If CurrentPayMethodValue() = 2 And Not IsNothing(e) Then
                ' The prompt is prefilled with the FatoraNote already stored for this FatoraID, so
                ' re-saving an existing invoice shows its earlier number.
                Dim HisFatoraNote As String = OBJ.GetValue("SELECT FatoraNote  FROM TblKhedma WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString) & " ", "FatoraNote")

                Dim userinput As String = DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال رقم العمليـة للبطاقة...", "الحفظ", HisFatoraNote)

                ' A cancelled box (Nothing) or a blank entry stops the save; any other text goes
                ' into the FatoraNote control.
                If IsNothing(userinput) OrElse userinput.Trim = "" Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("عذراً... يـجـب إدخـال رقم العمليـة للبطاقة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                Else
                    FatoraNote.Text = userinput
                End If

            End If

            ' An empty grid ends the save without a message. ValidateHospitalLineStores can then
            ' reject the lines before any write happens.
            If GridView1.RowCount = 0 Then Exit Sub
            If Not ValidateHospitalLineStores() Then Exit Sub

            SickNo.Text = SickNo.Text

            ' A blank or zero admission number is normalised to 0.
            If OBJ.ToDec(EnterNo.Text, vbNullString) = 0 Then EnterNo.Text = 0

            ' fat_info and visit_no are derived from Is_Visit_Esal here, replacing any loaded
            ' value. A plain service invoice gets fat_khedma with visit number 0, while a visit
            ' receipt gets its number later in the insert branch.
            If Is_Visit_Esal = True Then
                fat_info.Text = "esal_visit"
            Else : fat_info.Text = "fat_khedma"
                visit_no.Text = "0"
            End If

            ' esal_don is 0 for pay method 1 and 1 for every other method.
            If CurrentPayMethodValue() = 1 Then
                esal_don.Text = "0"
            Else
                esal_don.Text = "1"
            End If

            ' Review window: finds the patient's most recent non-deleted examination (كشف) receipt
            ' with the same doctor, taking the highest FatoraID as the latest.
            MyDay = "SELECT TOP(1) SaveDate FROM TblKhedma WHERE SickNo=" & OBJ.ToDec(SickNo.Text, vbNullString) & " AND DocNo=" & OBJ.ToDec(DocNo.Text, vbNullString) & " AND FatoraInfo=N'esal_visit' AND VisitType=N'كشف' AND Del=0 ORDER BY FatoraID DESC"
            EsalDate = OBJ.GetValue(MyDay, "SaveDate")
            If EsalDate <> "" Then
                ' MorajaDay is the number of days the doctor allows, and 0 disables the limit. For
                ' example, MorajaDay 7 with a last examination 10 days ago gives 7 < 10, so a
                ' follow-up is refused. Examinations, preliminary bookings and plain service
                ' invoices pass whatever the gap.
                Dim DocEditDay As Object = OBJ.ToDec(OBJ.GetValue("SELECT MorajaDay FROM TblDoctor WHERE DocNo=" & OBJ.ToDec(DocNo.Text, vbNullString) & "", "MorajaDay"), vbNullString)
                ' The stored date is converted with the current culture. Subtracting it from
                ' Now.Date gives the day count compared above, and a time part on the stored value
                ' makes that count fractional.
                Dim EsalDateFormat As Date = EsalDate
                Dim DaysSinceEsal As TimeSpan = Now.Date - EsalDateFormat
                If DocEditDay <> 0 And DocEditDay < DaysSinceEsal.TotalDays And (visit_type.Text <> "حجز مبدئي" And visit_type.Text <> "كشف" And visit_type.Text <> "فاتورة خدمة") Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("لا يـمكـن حـجـز مراجعة لهذا الحـالة, لتجاوزه المدة المسموحة من الطبيب", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If

            ' A zero FatoraID means the invoice has never been saved, so this branch inserts; a
            ' non-zero one goes to the update branch.
            If Val(FatoraID.Text) = 0 Then 'save


                ' User 0 bypasses the create check, as does a silent call. Otherwise the
                ' hospital.invoice Create action is evaluated together with the BarHospitalKhedma
                ' flag from UserDr.
                If User <> 0 Then
                    If Not IsNothing(e) AndAlso Not SilaPermissionEvaluator.CanExecuteResource("hospital.invoice", "Create", OBJ.ToDec(UserDr("BarHospitalKhedma"), vbNullString) <> 0) Then : DevExpress.XtraEditors.XtraMessageBox.Show("عذرًا... ليست لديك صلاحية إنشاء هذا المستند.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                End If


                ' Stops when AdmissionRoomChargeAlreadyExists reports true, before any field is
                ' stamped or any number reserved.
                If AdmissionRoomChargeAlreadyExists() Then Exit Sub

                ' Save and edit users both start as the creator. SaveDate, SaveTime and Del on the
                ' row are stamped again by an UPDATE right after the header insert.
                SaveUser.Text = User
                EditUser.Text = User

                SaveTime.Text = Format(Now, "HH:mm:ss")

                EditDate.Text = Format(Now, "yyyy-MM-dd")
                EditTime.Text = Format(Now, "HH:mm:ss")

                If Is_Visit_Esal = True Then
                    ' Visit numbers run per patient: one more than the highest VisitNo across the
                    ' patient's TblKhedma rows, so 4 when the highest is 3.
                    visit_no.Text = OBJ.GetMaxID("TblKhedma", "VisitNo", "WHERE SickNo=" & OBJ.ToDec(SickNo.Text, vbNullString)) + 1
                End If


                ' Duplicate guard for visit receipts. It matches any non-deleted row today for the
                ' same patient, doctor and period that is neither a plain service invoice nor a
                ' preliminary booking. Single quotes in the period are doubled so the text stays
                ' inside its literal.
                Dim CheckVisitNo As Object = "SELECT VisitNo FROM TblKhedma WHERE SaveDate='" & Format(Now.Date, "yyyy-MM-dd") & "' AND SickNo=" & OBJ.ToDec(SickNo.Text, vbNullString) & " AND DocNo=" & OBJ.ToDec(DocNo.Text, vbNullString) & " AND VisitFatra=N'" & VisitFatra.Text.Trim.Replace("'", "''") & "' AND FatoraInfo<>N'fat_khedma' AND VisitType<>N'حجز مبدئي' AND Del=0 "
                If (OBJ.CheckRecordExsist(CheckVisitNo) And fat_info.Text = "esal_visit") Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("تـم حـجـز هـذا الإيـصـال مـسـبـقاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                ' Uses the same filter but excludes examinations instead of preliminary bookings,
                ' so it catches a non-deleted preliminary booking (or other non-examination visit
                ' row) in the same slot.
                Dim CheckHajzMobadi As Object = "SELECT VisitNo FROM TblKhedma WHERE SaveDate='" & Format(Now.Date, "yyyy-MM-dd") & "' AND SickNo=" & OBJ.ToDec(SickNo.Text, vbNullString) & " AND DocNo=" & OBJ.ToDec(DocNo.Text, vbNullString) & " AND VisitFatra=N'" & VisitFatra.Text.Trim.Replace("'", "''") & "' AND FatoraInfo<>N'fat_khedma' AND VisitType<>N'كشف' AND Del=0 "
                If (OBJ.CheckRecordExsist(CheckHajzMobadi) And fat_info.Text = "esal_visit") Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("يـوجد حجز مبدئي لـهذه الحالة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If


                ' New invoices accept cash or deferred payment only. As the message states, a card
                ' amount is entered through the settlement window instead.
                If CurrentPayMethodValue() = 2 Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("للفواتير الجديدة اختر نقدي أو آجل فقط؛ مبلغ البطاقة يُدخل من نافذة السداد", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If


                ' ShiftID is cleared first so an invoice that needs no shift is stored with shift
                ' 0. Otherwise PrepareNewFinancialShift fills the ShiftID control or cancels the
                ' save.
                ShiftID.Text = "0"
                If HospitalInvoiceSaveRequiresShift() AndAlso Not VelratoHospitalShiftGuard.PrepareNewFinancialShift(Me, ShiftID) Then Exit Sub
                ' Settlement is prompted before an invoice number is reserved, so cancelling there
                ' consumes no number.
                If Not PromptHospitalSettlement() Then Exit Sub
                ' The reserved number is written with the invariant culture so no group separators
                ' reach the text box. A result of 0 means the reservation failed.
                FatoraID.Text = ReserveMedicalInvoiceNumber().ToString(Globalization.CultureInfo.InvariantCulture)
                If OBJ.ToDec(FatoraID.Text, vbNullString) = 0 Then
                    DevExpress.XtraEditors.XtraMessageBox.Show(If(MedicalOrderMode, "لم يتم حفظ طلب الخدمات ", "خطأ في حفظ فاتورة الخدمة "), "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                ' Resetting FatoraID to 0 on failure keeps the next attempt on the insert branch,
                ' instead of updating a header that was never written.
                If Not BeginMedicalInvoiceSave() Then
                    FatoraID.Text = "0"
                    Exit Sub
                End If
                If Not PrepareMappedHospitalSettlement() Then Exit Sub

                ' Inserts the header from the form. Only when that reports no error does the
                ' UPDATE run, stamping SaveUser, SaveDate and SaveTime from the clock and forcing
                ' Del to 0.
                Err = OBJ.AddNewRowByTableName("TblKhedma", Me, False, Nothing)
                If Err = "" Then
                    Dim UpSql As String = "UPDATE TblKhedma SET SaveUser=" & User & ", SaveDate='" & Format(Now, "yyyy-MM-dd") & "', SaveTime='" & Format(Now, "HH:mm:ss") & "', Del=0 WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString)
                    HospitalSqlCommand(UpSql)
                End If
                ' Room-charge marking runs only after a clean header insert. An error from either
                ' step stops the save with the opaque failure message.
                If Err = "" Then Err = MarkAdmissionRoomChargeHeader()
                If Err <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", If(MedicalOrderMode, "لم يتم حفظ طلب الخدمات ", "خطأ في حفظ فاتورة الخدمة ") & "" & vbNewLine & "" & Err, "FrmSickFatora.SaveInvoiceCore", Me, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                ' Lines are replaced wholesale: this invoice's service lines are deleted, then
                ' every grid row with an item is inserted. The delete's result stays in Err, and
                ' the check after the loop reports it.
                Dim MyDelSqlStrFatoraOld As String = "DELETE FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString) & " AND HospitalInfo=N'fat_khedma'"
                Err = HospitalSqlCommand(MyDelSqlStrFatoraOld)
                ' MAX runs over the same filter that was just deleted, so numbering continues from
                ' whatever ToDec gives for that empty result. If that is 0, the lines get 1, 2, 3
                ' in grid order.
                Dim sqlMaxSerial As Object = "SELECT MAX(LineIndex) AS LineIndex FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString) & " And HospitalInfo =N'fat_khedma'"
                Dim LineIndex As Object = OBJ.ToDec(OBJ.GetValue(sqlMaxSerial, "LineIndex"), vbNullString)

                ' Cache keyed by the SQL text, so an item repeated on several rows, or units
                ' shared between items, reaches TblUnity once per distinct query.
                Dim UnitIDCache As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

                ' Each row is read through its display text, so values arrive as strings shown in
                ' the grid.
                For ind As Integer = 0 To GridView1.RowCount - 1
                    Dim EiadaNo As String = GridView1.GetRowCellDisplayText(ind, colEiadaNo)
                    Dim DocNo As String = GridView1.GetRowCellDisplayText(ind, colDocNo)
                    Dim ItemID As String = GridView1.GetRowCellDisplayText(ind, colItemID)
                    ' The store comes from the row's department through GetHospitalEiadaStoreID,
                    ' not from a grid column.
                    Dim StoreID As Long = GetHospitalEiadaStoreID(OBJ.ToDec(EiadaNo, vbNullString))
                    Dim exam_no As String = GridView1.GetRowCellDisplayText(ind, G_exam_no)

                    ' A blank service date becomes year 1 here, which the 1753 test further down
                    ' drops, so that line is stored without KhedmaDate.
                    Dim KhedmaDate As String = GridView1.GetRowCellDisplayText(ind, G_khedma_date).ToString
                    If KhedmaDate = "" Then
                        KhedmaDate = "0001-01-01 00:00"
                    End If
                    Try
                        ' Formatting and re-parsing cuts the value to the minute. The Date is then
                        ' turned back into a String in the current culture, and TryParse reads it
                        ' later. Text that CDate cannot read falls into the Catch and ends as an
                        ' empty string.
                        KhedmaDate = CDate(Format(CDate(KhedmaDate), "yyyy-MM-dd HH:mm"))
                    Catch ex As Exception
                        KhedmaDate = ""
                    End Try

                    ' UpKhedmDateTxt is non-empty exactly when a date survived parsing, and the
                    ' line insert tests it for that.
                    Dim UpKhedmDateTxt As String = ""
                    If KhedmaDate <> "" Then
                        UpKhedmDateTxt = "KhedmaDate=" & KhedmaDate & ", "
                    End If

                    ' Only rows whose item ID is above zero are written; a row with item 0 gets no
                    ' TblFatoraHaraka line.
                    If ItemID > 0 Then
                        ' Uses the item's default unit (UnitDefult = 1), then that unit's UnitKmia
                        ' factor. A zero factor becomes 1 so the unit counts one-to-one.
                        Dim sqlUnit As String = "SELECT TOP(1) UnitID FROM TblUnity WHERE ItemID=" & ItemID & " AND UnitDefult=1"
                        If Not UnitIDCache.ContainsKey(sqlUnit) Then UnitIDCache(sqlUnit) = OBJ.GetValue(sqlUnit, "UnitID")
                        Dim UnitID As Object = OBJ.ToDec(UnitIDCache(sqlUnit), vbNullString)
                        Dim sqlUnitKmia As Object = "SELECT TOP(1) UnitKmia FROM TblUnity WHERE UnitID=" & UnitID
                        If Not UnitIDCache.ContainsKey(sqlUnitKmia) Then UnitIDCache(sqlUnitKmia) = OBJ.GetValue(sqlUnitKmia, "UnitKmia")
                        Dim UnitKmia As Object = OBJ.ToDec(UnitIDCache(sqlUnitKmia), vbNullString)
                        If UnitKmia = 0 Then UnitKmia = 1
                        ' NewLineIndex is taken before LineIndex advances, so both hold the same
                        ' next number. That number goes into the row and into
                        ' BindMedicalSavedLine.
                        Dim NewLineIndex As Object = LineIndex + 1
                        LineIndex = LineIndex + 1
                        Dim addFatoraRowParameters As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                        addFatoraRowParameters("FatoraID") = OBJ.ToDec(FatoraID.Text, vbNullString)
                        ' Lines carry the sheet document type, no cost centre, zero item cost and
                        ' zero purchase quantity.
                        addFatoraRowParameters("DocumentType") = DocumentType_Sheet
                        addFatoraRowParameters("TreeCostID") = 0
                        addFatoraRowParameters("ItemID") = ItemID
                        addFatoraRowParameters("ItemName") = GridView1.GetRowCellDisplayText(ind, colItemName)
                        addFatoraRowParameters("EiadaTypeNo") = GridView1.GetRowCellDisplayText(ind, colEiadaTypeNo)
                        addFatoraRowParameters("EiadaNo") = GridView1.GetRowCellDisplayText(ind, colEiadaNo)
                        addFatoraRowParameters("DocNo") = GridView1.GetRowCellDisplayText(ind, colDocNo)
                        addFatoraRowParameters("UnitID") = UnitID
                        addFatoraRowParameters("UnitKmia") = UnitKmia
                        ' One grid quantity fills FatoraKmia, Kmia and KmiaPay alike.
                        addFatoraRowParameters("FatoraKmia") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_kmia), vbNullString)
                        addFatoraRowParameters("Kmia") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_kmia), vbNullString)
                        addFatoraRowParameters("KmiaShra") = 0
                        addFatoraRowParameters("KmiaPay") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_kmia), vbNullString)
                        addFatoraRowParameters("ItemCost") = 0
                        ' The price fills both Sar and CurrSar with CurrSarf 1 and CurrID
                        ' SysCurrID, so lines written here are in the system currency at rate 1.
                        addFatoraRowParameters("Sar") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_ItemSar), vbNullString)
                        addFatoraRowParameters("CurrID") = OBJ.ToDec(SysCurrID, vbNullString)
                        addFatoraRowParameters("CurrSarf") = 1
                        addFatoraRowParameters("CurrSar") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_ItemSar), vbNullString)
                        ' Sum, Almadfo and SumAlmadfo are copied from their grid columns, not
                        ' recomputed here.
                        addFatoraRowParameters("Sum") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_sum), vbNullString)
                        addFatoraRowParameters("Almadfo") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_almadfo), vbNullString)
                        addFatoraRowParameters("SumAlmadfo") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_sum_almadfo), vbNullString)
                        addFatoraRowParameters("StoreID") = StoreID
                        addFatoraRowParameters("HospitalInfo") = "fat_khedma"
                        addFatoraRowParameters("HideRow") = 0
                        addFatoraRowParameters("LineIndex") = NewLineIndex
                        Dim khedmaDateValue As Date
                        ' KhedmaDate is added only when a date survived and its year is at least
                        ' 1753, the lower bound of SQL Server's datetime type. The year-1
                        ' placeholder for a blank date is therefore left out.
                        If UpKhedmDateTxt <> "" AndAlso Date.TryParse(KhedmaDate, khedmaDateValue) AndAlso khedmaDateValue.Year >= 1753 Then addFatoraRowParameters("KhedmaDate") = khedmaDateValue
                        ' A line error is thrown rather than stored in Err, so it leaves the
                        ' method as an exception and bypasses the Err check below.
                        Dim parametricLineError As String = OBJ.AddFieldRow("TblFatoraHaraka", addFatoraRowParameters)
                        If Not String.IsNullOrWhiteSpace(parametricLineError) Then Throw New InvalidOperationException(parametricLineError)
                        ' Ties grid row ind to the LineIndex just stored for it.
                        BindMedicalSavedLine(ind, NewLineIndex)
                    End If
                Next

                ' At this point Err still holds the result of the line delete.
                If Err.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", If(MedicalOrderMode, "لم يتم حفظ طلب الخدمات ", "خطأ في حفظ فاتورة الخدمة ") & "" & vbNewLine & "" & Err, "FrmSickFatora.SaveInvoiceCore", Me, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                ' Reviews (مراجعة) and preliminary bookings get no receipt or journal. Every other
                ' visit type gets a receipt number from TblEsalQabdNo and a journal header in
                ' TblQaidNo.
                If visit_type.Text <> "مراجعة" And visit_type.Text <> "حجز مبدئي" Then
                    ' The identity insert returns the new EsalID. A non-empty error message stops
                    ' the save after the header and lines are already written.
                    Dim esalIdentity As VelratoIdentityInsertResult = OBJ.AddNewRowWithIdentityCached("TblEsalQabdNo", "EsalID", OBJ.ToDec(User, vbNullString), "SaveUser=" & User)
                    Err = esalIdentity.ErrorMessage

                    If Err <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", If(MedicalOrderMode, "لم يتم حفظ طلب الخدمات ", "خطأ في حفظ فاتورة الخدمة ") & "" & vbNewLine & "" & Err, "FrmSickFatora.SaveInvoiceCore", Me, MessageBoxIcon.Warning)
                        Exit Sub
                    Else
                        esal_no.Text = esalIdentity.Identity
                        HospitalSqlCommand("UPDATE TblKhedma SET EsalNo=" & OBJ.ToDec(esal_no.Text, vbNullString) & " WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString))
                    End If
                    ' Journal header fields as an assignment string. SaveDate and DocumentDate
                    ' come from the SaveDate control, the time from the clock, the invoice number
                    ' fills both DocumentID and DocumentNo, and the ShiftID prepared above ties
                    ' the entry to the invoice's shift.
                    Dim txtq_ As Object = "SaveUser=" & User & ", SaveDate= " & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") & ", SaveTime= " & Format(Now, "HH:mm:ss") & ", DocumentDate=" & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") & ", DocumentType=" & DocumentType_Sheet & ", DocumentID=" & OBJ.ToDec(FatoraID.Text, vbNullString) & ", DocumentNo=" & OBJ.ToDec(FatoraID.Text, vbNullString) & ", DocumentWait=0, QaidNote=فاتورة خدمة رقم: " & OBJ.ToDec(FatoraID.Text, vbNullString) & ", ShiftID=" & OBJ.ToDec(ShiftID.Text, vbNullString) & ", Del=0"
                    Dim qaidIdentity As VelratoIdentityInsertResult = OBJ.AddNewRowWithIdentityCached("TblQaidNo", "QaidID", OBJ.ToDec(User, vbNullString), txtq_)
                    Err = qaidIdentity.ErrorMessage
                    If Err <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", If(MedicalOrderMode, "لم يتم حفظ طلب الخدمات ", "خطأ في حفظ فاتورة الخدمة ") & "" & vbNewLine & "" & Err, "FrmSickFatora.SaveInvoiceCore", Me, MessageBoxIcon.Warning)
                        Exit Sub
                    Else
                        ' The new QaidID goes back into the form and onto the header, and the same
                        ' UPDATE refreshes the header's save stamps.
                        QaidID.Text = qaidIdentity.Identity
                        HospitalSqlCommand("UPDATE TblKhedma SET QaidID=" & OBJ.ToDec(QaidID.Text, vbNullString) & ", SaveUser=" & User & ", SaveDate='" & Format(Now, "yyyy-MM-dd") & "', SaveTime='" & Format(Now, "HH:mm:ss") & "', Del=0 WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString))
                    End If

                    ' save_qaid runs once QaidID is set. Its result is read from
                    ' LastQaidSaveSucceeded, and a failure stops before the invoice is published.
                    save_qaid()

                    If Not LastQaidSaveSucceeded Then
                        Exit Sub
                    End If

                End If

            ElseIf Val(FatoraID.Text) <> 0 Then 'update

                ' The stored VisitType, not the form's, drives the update rules. Preliminary
                ' bookings skip the edit permission, the confirmation and the in-place journal
                ' update.
                Dim visitType As String = OBJ.GetValue("SELECT VisitType FROM TblKhedma WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString), "VisitType")


                ' Edits that are not preliminary bookings need the hospital.invoice Edit right
                ' together with the ChEditFat flag, and user 0 is exempt. A silent call exits
                ' without a message.
                If (User <> 0 AndAlso Not SilaPermissionEvaluator.CanExecuteResource("hospital.invoice", "Edit", OBJ.ToDec(UserDr("ChEditFat"), vbNullString) <> 0)) And visitType <> "حجز مبدئي" Then
                    If IsNothing(e) Then Exit Sub

                    DevExpress.XtraEditors.XtraMessageBox.Show("لـيـس لـديـك الـصلاحـيـات اللازمـة لـتـنـفـيـذ هـذا الإجـراء", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If


                ' The confirmation defaults to No (Button2), so pressing Enter cancels the edit.
                If visitType <> "حجز مبدئي" AndAlso Not IsNothing(e) AndAlso DevExpress.XtraEditors.XtraMessageBox.Show("هل تريد تأكـيــد التعديل ؟", "تأكيد التعديل", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub

                Dim storedShiftError As String = ""
                ' The shift stored on the invoice, not the current one, governs the edit; any
                ' error reading it stops the save.
                Dim storedShiftID As Long = VelratoHospitalShiftGuard.ReadStoredShiftID("TblKhedma", "FatoraID", CLng(OBJ.ToDec(FatoraID.Text, vbNullString)), storedShiftError)
                If storedShiftError <> "" Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("تعذر قراءة وردية الفاتورة. أعد فتحها ثم أعد المحاولة" & vbNewLine & storedShiftError, "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                Dim savedEsalSnapshotError As String = ""
                ' Snapshot of the saved header taken before the settlement prompt. It is compared
                ' again once the scope is held, to detect changes made while the dialog was open.
                Dim savedEsalSnapshot As DataRow = ReadHospitalInvoiceSaveSnapshot(CLng(OBJ.ToDec(FatoraID.Text, vbNullString)), savedEsalSnapshotError)
                If savedEsalSnapshotError <> "" Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("تعذر قراءة بيانات الفاتورة قبل السداد" & vbNewLine & savedEsalSnapshotError, "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ' A receipt number on disk that differs from the form's means another window
                ' changed the invoice, so the form must be reopened.
                If CLng(OBJ.ToDec(savedEsalSnapshot("EsalNo"), vbNullString)) <> CLng(OBJ.ToDec(esal_no.Text, vbNullString)) Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("رقم إيصال الفاتورة تغير. أعد فتحها قبل الحفظ", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                Dim editShiftStatus As String = ""
                ' The stored shift must still accept edits; editShiftStatus carries the reason
                ' when it does not.
                If Not VelratoHospitalShiftGuard.EditingAllowedForStoredShift(storedShiftID, "فاتورة خدمة رقم: " & OBJ.ToDec(FatoraID.Text, vbNullString), editShiftStatus) Then
                    If IsNothing(e) Then Exit Sub
                    DevExpress.XtraEditors.XtraMessageBox.Show(editShiftStatus, "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                ' The journal written below reuses the invoice's original shift.
                ShiftID.Text = storedShiftID.ToString(Globalization.CultureInfo.InvariantCulture)

                ' The saved cash and card split seeds the settlement fields, so the prompt opens
                ' with the existing values, and an unknown split clears them to zero. For example,
                ' a saved split of 300 cash and 200 card sets HospitalSettlementCashAmount to 300
                ' and HospitalSettlementCardAmount to 200.
                Dim savedSplitForPrompt As VelratoHospitalSettlement.SettlementSplit = VelratoHospitalSettlement.LoadSplit(OBJ.SQLconn, Nothing, CLng(OBJ.ToDec(FatoraID.Text, vbNullString)))
                If savedSplitForPrompt.ReadError <> "" Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("تعذر قراءة تفصيلة السداد المحفوظة" & vbNewLine & savedSplitForPrompt.ReadError, "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                If savedSplitForPrompt.SplitKnown Then
                    HospitalSettlementApplied = True
                    HospitalSettlementCashAmount = savedSplitForPrompt.CashAmount
                    HospitalSettlementCardAmount = savedSplitForPrompt.CardAmount
                    HospitalSettlementCardTreeID = savedSplitForPrompt.CardTreeID
                Else
                    HospitalSettlementApplied = False
                    HospitalSettlementCashAmount = 0D
                    HospitalSettlementCardAmount = 0D
                    HospitalSettlementCardTreeID = 0
                End If

                ' The prompt receives the saved card amount and account, plus Total, TotalAlmadfo
                ' and Alkhasm from the stored snapshot rather than from the form.
                If Not PromptHospitalSettlementCore(True, savedSplitForPrompt.CardAmount, savedSplitForPrompt.CardTreeID, savedSplitForPrompt.SplitKnown,
                                                     CType(OBJ.ToDec(savedEsalSnapshot("Total"), vbNullString), Decimal),
                                                     CType(OBJ.ToDec(savedEsalSnapshot("TotalAlmadfo"), vbNullString), Decimal),
                                                     CType(OBJ.ToDec(savedEsalSnapshot("Alkhasm"), vbNullString), Decimal)) Then
                    Exit Sub
                End If

                ' Every write of an edit runs inside this financial scope for the invoice, and End
                ' Using releases it even on Exit Sub. A Nothing result means another user holds
                ' the document.
                Using EditLock As VelratoHospitalFinancialScope = VelratoHospitalFinancialScope.Acquire(OBJ.SQLconn, DocumentType_Sheet, CLng(OBJ.ToDec(FatoraID.Text, vbNullString)), 5000)
                    If EditLock Is Nothing Then
                        DevExpress.XtraEditors.XtraMessageBox.Show("المستند قيد الاستخدام أو مقفل من مستخدم آخر. أعد المحاولة", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    ' Re-checks made under the scope, because anything could have changed while
                    ' the settlement dialog was open. The invoice must still exist undeleted, its
                    ' snapshot must match the earlier one, and its shift must be unchanged and
                    ' still editable.
                    If Not OBJ.CheckRecordExsist("SELECT FatoraID FROM TblKhedma WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString) & " AND ISNULL(Del,0)<>1") Then
                        DevExpress.XtraEditors.XtraMessageBox.Show("لم تعد هذه الفاتورة متاحة (حُذفت أو غُيرت من نافذة أخرى). أعد فتحها ثم أعد المحاولة", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    Dim lockedInvoiceError As String = ""
                    Dim lockedInvoiceSnapshot As DataRow = ReadHospitalInvoiceSaveSnapshot(CLng(OBJ.ToDec(FatoraID.Text, vbNullString)), lockedInvoiceError)
                    If lockedInvoiceError <> "" OrElse HospitalInvoiceSaveSnapshotChanged(savedEsalSnapshot, lockedInvoiceSnapshot) Then
                        DevExpress.XtraEditors.XtraMessageBox.Show("بيانات الفاتورة أو رقم الإيصال أو الوردية تغيرت أثناء فتح السداد. أعد فتح الفاتورة ثم أعد المحاولة" & If(lockedInvoiceError <> "", vbNewLine & lockedInvoiceError, ""), "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    If CLng(OBJ.ToDec(lockedInvoiceSnapshot("ShiftID"), vbNullString)) <> storedShiftID OrElse Not VelratoHospitalShiftGuard.EditingAllowedForStoredShift(storedShiftID, "فاتورة خدمة رقم: " & OBJ.ToDec(FatoraID.Text, vbNullString), editShiftStatus) Then
                        DevExpress.XtraEditors.XtraMessageBox.Show("وردية الفاتورة تغيرت أو أُقفلت. أعد فتح الفاتورة ثم أعد المحاولة", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    ' Financial lock state for the document. When it blocks this user, an
                    ' interactive call sees the lock's reason, and a silent call gets the
                    ' lock-badge refusal.
                    medicalVisitState = VelratoHospitalFinancialLock.EvaluateForDocument(OBJ.SQLconn, Nothing, DocumentType_Sheet, CLng(OBJ.ToDec(FatoraID.Text, vbNullString)))
                    If VelratoHospitalFinancialLock.BlocksEditingForUser(CLng(OBJ.ToDec(User, vbNullString)), medicalVisitState) Then
                        If Not IsNothing(e) Then
                            DevExpress.XtraEditors.XtraMessageBox.Show(medicalVisitState.Reason, "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        End If
                        VelratoDocumentEditState.ShowRefusal(Me, "المستند مقفل؛ افتح قفله من شارة «مقفل» ثم علّقه قبل تعديله.", FatoraID.Text)
                        Exit Sub
                    End If

                    ' Journal review is re-read within the scope. A negative result means the
                    ' check itself failed, and 1 means the linked entry was reviewed after the
                    ' document was opened; either stops the save.
                    Dim visitQaidID As Object = OBJ.ToDec(OBJ.GetValue("SELECT QaidID FROM TblKhedma WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString), "QaidID"), vbNullString)
                    Dim medicalReviewState As Integer = EditLock.RecheckJournalReviewed(visitQaidID, DocumentType_Sheet, CLng(OBJ.ToDec(FatoraID.Text, vbNullString)))
                    If medicalReviewState < 0 Then
                        If Not IsNothing(e) Then DevExpress.XtraEditors.XtraMessageBox.Show("تعذر التحقق من مراجعة القيد داخل النطاق المالي؛ لا يمكن الحفظ", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    ElseIf medicalReviewState = 1 Then
                        If Not IsNothing(e) Then
                            DevExpress.XtraEditors.XtraMessageBox.Show("القيد المرتبط تمت مراجعته أثناء فتح المستند؛ أعد فتح المستند بعد إلغاء المراجعة", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        End If
                        VelratoDocumentEditState.ShowRefusal(Me, "المستند مقفل؛ افتح قفله من شارة «مقفل» ثم علّقه قبل تعديله.", FatoraID.Text)
                        Exit Sub
                    End If

                    ' The saved split is reloaded under the scope and compared with the one used
                    ' for the prompt, so a concurrent settlement change aborts the save instead of
                    ' being overwritten.
                    Dim lockedSplitBeforeMove As VelratoHospitalSettlement.SettlementSplit = VelratoHospitalSettlement.LoadSplit(OBJ.SQLconn, Nothing, CLng(OBJ.ToDec(FatoraID.Text, vbNullString)))
                    If lockedSplitBeforeMove.ReadError <> "" Then
                        DevExpress.XtraEditors.XtraMessageBox.Show("تعذر التحقق من تفصيلة السداد داخل النطاق المالي" & vbNewLine & lockedSplitBeforeMove.ReadError, "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    If HospitalSettlementSplitChanged(savedSplitForPrompt, lockedSplitBeforeMove) Then
                        DevExpress.XtraEditors.XtraMessageBox.Show("تفصيلة السداد المحفوظة تغيرت من مستخدم آخر أثناء التعديل. أعد فتح الفاتورة ثم أعد المحاولة", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    ' Saving a preliminary booking makes the current user its SaveUser.
                    If visitType = "حجز مبدئي" Then
                        SaveUser.Text = User
                    End If

                    EditUser.Text = User
                    EditDate.Text = Format(Now, "yyyy-MM-dd")
                    EditTime.Text = Format(Now, "HH:mm:ss")

                    ' Same preparation as the insert branch, now done while the scope is held.
                    If Not BeginMedicalInvoiceSave() Then Exit Sub
                    If Not PrepareMappedHospitalSettlement() Then Exit Sub

                    ' The update targets only a non-deleted row. When it succeeds, the edit stamps
                    ' are written from the clock.
                    Err = OBJ.UpdateRowByQuery("SELECT * FROM TblKhedma WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString) & " AND ISNULL(Del,0)<>1", Me)

                    If Err = "" Then
                        Dim UpSql As String = "UPDATE TblKhedma SET EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "' WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString)
                        HospitalSqlCommand(UpSql)
                    End If

                    If Err.Trim <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", If(MedicalOrderMode, "لم يتم حفظ طلب الخدمات ", "خطأ في حفظ فاتورة الخدمة ") & "" & vbNewLine & "" & Err, "FrmSickFatora.SaveInvoiceCore", Me, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    ' Lines are replaced as on insert: delete, then number from the MAX over the
                    ' emptied set.
                    Dim MyDelSqlStrFatoraOld As String = "DELETE FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString) & " AND HospitalInfo=N'fat_khedma'"
                    Err = HospitalSqlCommand(MyDelSqlStrFatoraOld)

                    Dim sqlMaxSerial As Object = "SELECT MAX(LineIndex) AS LineIndex FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString) & " And HospitalInfo =N'fat_khedma'"
                    Dim LineIndex As Object = OBJ.ToDec(OBJ.GetValue(sqlMaxSerial, "LineIndex"), vbNullString)

                    Dim UnitIDCache As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

                    For ind As Integer = 0 To GridView1.RowCount - 1
                        Dim EiadaNo As String = GridView1.GetRowCellDisplayText(ind, colEiadaNo)
                        Dim DocNo As String = GridView1.GetRowCellDisplayText(ind, colDocNo)
                        Dim ItemID As String = GridView1.GetRowCellDisplayText(ind, colItemID)
                        Dim StoreID As Long = GetHospitalEiadaStoreID(OBJ.ToDec(EiadaNo, vbNullString))

                        Dim exam_no As String = GridView1.GetRowCellDisplayText(ind, G_exam_no)

                        ' Unlike the insert branch, a blank service date becomes the current time
                        ' here, so the line keeps KhedmaDate set to now, cut to the minute.
                        Dim KhedmaDate As String = GridView1.GetRowCellDisplayText(ind, G_khedma_date).ToString
                        If KhedmaDate = "" Then
                            KhedmaDate = Now()
                        End If
                        Try
                            KhedmaDate = CDate(Format(CDate(KhedmaDate), "yyyy-MM-dd HH:mm"))
                        Catch ex As Exception
                            KhedmaDate = ""
                        End Try

                        Dim UpKhedmDateTxt As String = ""
                        If KhedmaDate <> "" Then
                            UpKhedmDateTxt = "KhedmaDate=" & KhedmaDate & ", "
                        End If

                        ' Same per-line mapping, unit lookup and 1753 date rule as the insert
                        ' branch; only the blank-date default differs.
                        If ItemID > 0 Then

                            Dim sqlUnit As String = "SELECT TOP(1) UnitID FROM TblUnity WHERE ItemID=" & ItemID & " AND UnitDefult=1"
                            If Not UnitIDCache.ContainsKey(sqlUnit) Then UnitIDCache(sqlUnit) = OBJ.GetValue(sqlUnit, "UnitID")
                            Dim UnitID As Object = OBJ.ToDec(UnitIDCache(sqlUnit), vbNullString)

                            Dim sqlUnitKmia As Object = "SELECT TOP(1) UnitKmia FROM TblUnity WHERE UnitID=" & UnitID
                            If Not UnitIDCache.ContainsKey(sqlUnitKmia) Then UnitIDCache(sqlUnitKmia) = OBJ.GetValue(sqlUnitKmia, "UnitKmia")
                            Dim UnitKmia As Object = OBJ.ToDec(UnitIDCache(sqlUnitKmia), vbNullString)

                            If UnitKmia = 0 Then UnitKmia = 1
                            Dim NewLineIndex As Object = LineIndex + 1

                            LineIndex = LineIndex + 1

                            Dim updateFatoraRowParameters As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                            updateFatoraRowParameters("FatoraID") = OBJ.ToDec(FatoraID.Text, vbNullString)
                            updateFatoraRowParameters("DocumentType") = DocumentType_Sheet
                            updateFatoraRowParameters("TreeCostID") = 0
                            updateFatoraRowParameters("ItemID") = ItemID
                            updateFatoraRowParameters("ItemName") = GridView1.GetRowCellDisplayText(ind, colItemName)
                            updateFatoraRowParameters("EiadaTypeNo") = GridView1.GetRowCellDisplayText(ind, colEiadaTypeNo)
                            updateFatoraRowParameters("EiadaNo") = GridView1.GetRowCellDisplayText(ind, colEiadaNo)
                            updateFatoraRowParameters("DocNo") = GridView1.GetRowCellDisplayText(ind, colDocNo)
                            updateFatoraRowParameters("UnitID") = UnitID
                            updateFatoraRowParameters("UnitKmia") = UnitKmia
                            updateFatoraRowParameters("FatoraKmia") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_kmia), vbNullString)
                            updateFatoraRowParameters("Kmia") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_kmia), vbNullString)
                            updateFatoraRowParameters("KmiaShra") = 0
                            updateFatoraRowParameters("KmiaPay") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_kmia), vbNullString)
                            updateFatoraRowParameters("ItemCost") = 0
                            updateFatoraRowParameters("Sar") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_ItemSar), vbNullString)
                            updateFatoraRowParameters("CurrID") = OBJ.ToDec(SysCurrID, vbNullString)
                            updateFatoraRowParameters("CurrSarf") = 1
                            updateFatoraRowParameters("CurrSar") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_ItemSar), vbNullString)
                            updateFatoraRowParameters("Sum") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_sum), vbNullString)
                            updateFatoraRowParameters("Almadfo") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_almadfo), vbNullString)
                            updateFatoraRowParameters("SumAlmadfo") = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, ind, G_sum_almadfo), vbNullString)
                            updateFatoraRowParameters("StoreID") = StoreID
                            updateFatoraRowParameters("HospitalInfo") = "fat_khedma"
                            updateFatoraRowParameters("HideRow") = 0
                            updateFatoraRowParameters("LineIndex") = NewLineIndex
                            Dim updateKhedmaDateValue As Date
                            If UpKhedmDateTxt <> "" AndAlso Date.TryParse(KhedmaDate, updateKhedmaDateValue) AndAlso updateKhedmaDateValue.Year >= 1753 Then updateFatoraRowParameters("KhedmaDate") = updateKhedmaDateValue
                            Dim parametricLineError As String = OBJ.AddFieldRow("TblFatoraHaraka", updateFatoraRowParameters)
                            If Not String.IsNullOrWhiteSpace(parametricLineError) Then Throw New InvalidOperationException(parametricLineError)
                            BindMedicalSavedLine(ind, NewLineIndex)
                        End If
                    Next

                    ' Err here holds the line delete's result.
                    If Err.Trim <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", If(MedicalOrderMode, "لم يتم حفظ طلب الخدمات ", "خطأ في حفظ فاتورة الخدمة ") & "" & vbNewLine & "" & Err, "FrmSickFatora.SaveInvoiceCore", Me, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    ' Billable visit types need a receipt and journal. Reviews and preliminary
                    ' bookings drop any existing ones in the Else branch.
                    If visit_type.Text <> "مراجعة" And visit_type.Text <> "حجز مبدئي" Then

                        ' No receipt yet: the receipt and journal header are created exactly as on
                        ' insert.
                        If Val(esal_no.Text) = 0 Then 'insert
                            Dim esalIdentity As VelratoIdentityInsertResult = OBJ.AddNewRowWithIdentityCached("TblEsalQabdNo", "EsalID", OBJ.ToDec(User, vbNullString), "SaveUser=" & User)
                            Err = esalIdentity.ErrorMessage

                            If Err <> "" Then
                                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", If(MedicalOrderMode, "لم يتم حفظ طلب الخدمات ", "خطأ في حفظ فاتورة الخدمة ") & "" & vbNewLine & "" & Err, "FrmSickFatora.SaveInvoiceCore", Me, MessageBoxIcon.Warning)
                                Exit Sub
                            Else
                                esal_no.Text = esalIdentity.Identity
                                HospitalSqlCommand("UPDATE TblKhedma SET EsalNo=" & OBJ.ToDec(esal_no.Text, vbNullString) & " WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString))
                            End If

                            Dim txtq_ As Object = "SaveUser=" & User & ", SaveDate= " & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") & ", SaveTime= " & Format(Now, "HH:mm:ss") & ", DocumentDate=" & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") & ", DocumentType=" & DocumentType_Sheet & ", DocumentID=" & OBJ.ToDec(FatoraID.Text, vbNullString) & ", DocumentNo=" & OBJ.ToDec(FatoraID.Text, vbNullString) & ", DocumentWait=0, QaidNote=فاتورة خدمة رقم: " & OBJ.ToDec(FatoraID.Text, vbNullString) & ", ShiftID=" & OBJ.ToDec(ShiftID.Text, vbNullString) & ", Del=0"
                            Dim qaidIdentity As VelratoIdentityInsertResult = OBJ.AddNewRowWithIdentityCached("TblQaidNo", "QaidID", OBJ.ToDec(User, vbNullString), txtq_)
                            Err = qaidIdentity.ErrorMessage
                            If Err <> "" Then
                                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", If(MedicalOrderMode, "لم يتم حفظ طلب الخدمات ", "خطأ في حفظ فاتورة الخدمة ") & "" & vbNewLine & "" & Err, "FrmSickFatora.SaveInvoiceCore", Me, MessageBoxIcon.Warning)
                                Exit Sub
                            Else
                                QaidID.Text = qaidIdentity.Identity
                                HospitalSqlCommand("UPDATE TblKhedma SET QaidID=" & OBJ.ToDec(QaidID.Text, vbNullString) & ", SaveUser=" & User & ", SaveDate='" & Format(Now, "yyyy-MM-dd") & "', SaveTime='" & Format(Now, "HH:mm:ss") & "', Del=0 WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString))
                            End If

                        Else 'update

                            ' An existing receipt on a non-preliminary invoice updates the journal
                            ' header in place, matched by document type and ID or by QaidID,
                            ' carrying edit stamps and the possibly changed SaveDate. A
                            ' preliminary booking instead gets a new journal header.
                            If visitType <> "حجز مبدئي" Then
                                Dim txtq_ As Object = "UPDATE TblQaidNo SET EditUser=" & User & ", SaveDate='" & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") & "', DocumentDate='" & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") & "', EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "', DocumentType=" & DocumentType_Sheet & ", DocumentID=" & OBJ.ToDec(FatoraID.Text, vbNullString) & ", DocumentNo=N'" & OBJ.ToDec(FatoraID.Text, vbNullString) & "'" & ", DocumentWait=0 WHERE ((DocumentType=" & DocumentType_Sheet & " AND DocumentID=" & OBJ.ToDec(FatoraID.Text, vbNullString) & ") OR QaidID=" & OBJ.ToDec(QaidID.Text, vbNullString) & ") "
                                HospitalSqlCommand(txtq_)
                            Else
                                Dim txtq_ As Object = "SaveUser=" & User & ", SaveDate= " & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") & ", SaveTime= " & Format(Now, "HH:mm:ss") & ", DocumentDate=" & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") & ", DocumentType=" & DocumentType_Sheet & ", DocumentID=" & OBJ.ToDec(FatoraID.Text, vbNullString) & ", DocumentNo=" & OBJ.ToDec(FatoraID.Text, vbNullString) & ", DocumentWait=0, QaidNote=فاتورة خدمة رقم: " & OBJ.ToDec(FatoraID.Text, vbNullString) & ", ShiftID=" & OBJ.ToDec(ShiftID.Text, vbNullString) & ", Del=0"
                                Dim qaidIdentity As VelratoIdentityInsertResult = OBJ.AddNewRowWithIdentityCached("TblQaidNo", "QaidID", OBJ.ToDec(User, vbNullString), txtq_)
                                Err = qaidIdentity.ErrorMessage
                                If Err <> "" Then
                                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", If(MedicalOrderMode, "لم يتم حفظ طلب الخدمات ", "خطأ في حفظ فاتورة الخدمة ") & "" & vbNewLine & "" & Err, "FrmSickFatora.SaveInvoiceCore", Me, MessageBoxIcon.Warning)
                                    Exit Sub
                                Else
                                    QaidID.Text = qaidIdentity.Identity
                                    HospitalSqlCommand("UPDATE TblKhedma SET QaidID=" & OBJ.ToDec(QaidID.Text, vbNullString) & ", SaveUser=" & User & ", SaveDate='" & Format(Now, "yyyy-MM-dd") & "', SaveTime='" & Format(Now, "HH:mm:ss") & "', Del=0 WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString))
                                End If
                            End If

                            ' If no QaidID is known after either path, a journal header is created
                            ' so the invoice has one before save_qaid runs.
                            If Val(QaidID.Text) = 0 Then
                                Dim txtq_ As Object = "SaveUser=" & User & ", SaveDate= " & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") & ", SaveTime= " & Format(Now, "HH:mm:ss") & ", DocumentDate=" & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") & ", DocumentType=" & DocumentType_Sheet & ", DocumentID=" & OBJ.ToDec(FatoraID.Text, vbNullString) & ", DocumentNo=" & OBJ.ToDec(FatoraID.Text, vbNullString) & ", DocumentWait=0, QaidNote=فاتورة خدمة رقم: " & OBJ.ToDec(FatoraID.Text, vbNullString) & ", ShiftID=" & OBJ.ToDec(ShiftID.Text, vbNullString) & ", Del=0"
                                Dim qaidIdentity As VelratoIdentityInsertResult = OBJ.AddNewRowWithIdentityCached("TblQaidNo", "QaidID", OBJ.ToDec(User, vbNullString), txtq_)
                                Err = qaidIdentity.ErrorMessage
                                If Err <> "" Then
                                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", If(MedicalOrderMode, "لم يتم حفظ طلب الخدمات ", "خطأ في حفظ فاتورة الخدمة ") & "" & vbNewLine & "" & Err, "FrmSickFatora.SaveInvoiceCore", Me, MessageBoxIcon.Warning)
                                    Exit Sub
                                Else
                                    QaidID.Text = qaidIdentity.Identity
                                    HospitalSqlCommand("UPDATE TblKhedma SET QaidID=" & OBJ.ToDec(QaidID.Text, vbNullString) & ", SaveUser=" & User & ", SaveDate='" & Format(Now, "yyyy-MM-dd") & "', SaveTime='" & Format(Now, "HH:mm:ss") & "', Del=0 WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString))
                                End If
                            End If
                        End If

                        ' A failed journal save stops before publishing, and End Using still
                        ' releases the scope.
                        save_qaid()

                        If Not LastQaidSaveSucceeded Then
                            Exit Sub
                        End If

                    Else

                        ' Switching to a review or preliminary type soft-deletes the journal
                        ' header and its rows with a note, clears EsalNo and QaidID on the
                        ' invoice, and resyncs by that QaidID. The form fields are zeroed last
                        ' because the sync call reads QaidID.Text.
                        If Val(QaidID.Text) <> 0 Then
                            HospitalSqlCommand("UPDATE TblQaidNo SET Del=1, QaidNote=N'تغيير الزيارة إلي مراجة' WHERE QaidID=" & OBJ.ToDec(QaidID.Text, vbNullString) & "")
                            HospitalSqlCommand("UPDATE TblQaid SET Del=1, Note=N'تغيير الزيارة إلي مراجة' WHERE QaidID=" & OBJ.ToDec(QaidID.Text, vbNullString) & "")
                            HospitalSqlCommand("UPDATE TblKhedma SET EsalNo=0, QaidID=0 WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, vbNullString))
                            If OBJ.ToDec(QaidID.Text, vbNullString) <> 0 Then
                                TelvaBexModule.SetTreeMelsavelByQaidSync(CLng(OBJ.ToDec(QaidID.Text, vbNullString)))
                            End If
                            QaidID.Text = "0"
                            esal_no.Text = "0"
                        End If

                    End If

                End Using

            Else
                Exit Sub
            End If

            ' Shared finish for both branches: HajezNo takes the value from DailyDoctorVisitOrder.
            HajezNo.Text = DailyDoctorVisitOrder()

            ' A missing MedicalSaveScope means publication was never prepared, and that is raised
            ' as an error instead of skipping publication silently.
            If MedicalSaveScope Is Nothing Then Throw New InvalidOperationException("لم يتم تحضير نشر خدمات الفاتورة.")
            MedicalSaveScope.PublishInvoice()
            ' The success flag and pending notification are set only after publishing. The
            ' notification carries the connection string, document type, invoice, patient and the
            ' departments of the draft lines.
            LastInvoiceSaveSucceeded = True
            pendingCommittedNotification = New MedicalInvoiceCommittedEventArgs(MedicalClinicalSql.ConnectionString(), CLng(DocumentType_Sheet), CLng(OBJ.ToDec(FatoraID.Text, vbNullString)), CLng(OBJ.ToDec(SickNo.Text, vbNullString)), MedicalDrafts().Select(Function(line) line.EiadaNo))
            ' The history text records the invoice number, the patient name and the time of the
            ' save.
            HistoryNote = "حفظ فاتورة خدمة مستشفى رقم [ " & OBJ.ToDec(FatoraID.Text, vbNullString) & " ] للحالة [ " & SickName.Text.Trim & " ]  عند الساعة: " & Now() & " "
            TelvaBexModule.SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, vbNullString), "حفظ فاتورة خدمة مستشفى", HistoryNote)

            ' Room-charge completion runs after publishing and history.
            CompleteAdmissionRoomCharge()

            ' Order-mode forms and temporary invoices close themselves after a successful save.
            If MedicalOrderMode OrElse FatType = "Tmp_Fat" Then
                Dispose()
            End If
        End If
    End Sub

End Class
