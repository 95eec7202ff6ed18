' Adds invoice lines to the grid-bound khedmaDt table through one click handler shared by five
' buttons. The button that fires it decides where the list of item IDs comes from. The service
' button uses a picker dialog that can also return a department and doctor for each line. The item
' button uses an item picker. The three visit buttons each look up a single item and switch the
' invoice into visit-receipt mode. In room mode, the room item, its attached services and a
' file-fee item are appended. Each ID is priced and turned into a pending row, and the rows are
' added only after every ID has passed.
Imports DevExpress.DataAccess.Native.Excel
Imports DevExpress.Utils.Extensions
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.XtraEditors
Imports TelvaBex.SilaError

Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' A sender that is not a SimpleButton leaves button as Nothing, which takes the service-picker
    ''' branch. A non-zero ItemID stops the picker dialog from being shown, and in room mode that
    ''' ItemID is appended to the list as the room line.
    ''' </summary>
    Private Sub btn_search_khedma_Click(sender As Object, e As EventArgs, Optional ItemID As Long = 0) Handles btn_morajaa.Click, btn_kashf.Click, btn_hajez_mabdaie.Click, btn_search_item.Click, btn_search_khedma.Click
        Dim button As SimpleButton = TryCast(sender, SimpleButton)
        ' In medical order mode, only the service and item buttons go on, and only when
        ' VerifyMedicalOrderContext returns True. Because of AndAlso, that check is never called
        ' for the visit buttons or a Nothing sender, which return here.
        If MedicalOrderMode AndAlso Not ((button Is btn_search_khedma OrElse button Is btn_search_item) AndAlso VerifyMedicalOrderContext()) Then
            Return
        End If
        ' The header values are the defaults for every new row. The service picker and the
        ' per-line snapshots can replace them later in the handler.
        Dim selEiadaTypeNo As Object = OBJ.ToDec(EiadaTypeNo.Text)
        Dim selEiadaNo As Object = OBJ.ToDec(EiadaNo.Text)
        Dim selDocNo As Object = OBJ.ToDec(DocNo.Text)
        Dim selEiadaTypeName As String = EiadaTypeName.Text
        Dim selEiadaName As String = EiadaName.Text
        Dim selDocName As String = DocName.Text
        ' dt collects the item IDs to add, in order. selectedLineSnapshot keys each picked service
        ' line by ItemID. clearExistingLines is set only by the visit buttons, so that the rows
        ' already present are replaced instead of kept.
        Dim dt As New ArrayList
        Dim selectedLineSnapshot As New Dictionary(Of Long, MedicalServiceSelectionLine)
        Dim clearExistingLines As Boolean = False
        ' With a department already selected (SelectedEiadaNo above zero) but no patient number,
        ' adding services is refused.
        If button Is btn_search_khedma Then
            If SelectedEiadaNo > 0 AndAlso OBJ.ToDec(SickNo.Text) = 0 Then
                XtraMessageBox.Show(Me, "اختر المريض أولاً، ثم أضف تحاليل المختبر.",
                                    "طلب مختبر جديد", MessageBoxButtons.OK,
                                    MessageBoxIcon.Information)
                Return
            End If
        End If
        ' One of the two options must be checked. Later, ch_company decides whether the company
        ' price list replaces the doctor or base price.
        If ch_private.Checked = False And ch_company.Checked = False Then
            XtraMessageBox.Show("الرجــاء التـأكـد مـن إخـتـيـار نـوع المعاملة خــاص أو شـركـة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' The visit buttons price with the header doctor directly, so that doctor's price setup is
        ' checked here. The service path checks its doctors after picking, and the item path
        ' clears the doctor.
        If button IsNot Nothing AndAlso button IsNot btn_search_item AndAlso button IsNot btn_search_khedma AndAlso
           selDocNo > 0 AndAlso Not DoctorHasPriceConfiguration(selDocNo) Then
            XtraMessageBox.Show("عـذراً... هـذا الـطـبـيـب غـيـر مـرتـبـط بـفـئـة سـعـريـة أو قـائـمـة أسـعـار" & vbCrLf & "يـجـب تـحـديـد الـتـسـعـيـر مـن بـطـاقـة الـطـبـيـب أو قـوائـم أسـعـار الأطـبـاء أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' A Nothing sender is tested first, so button.Name is only read when button exists.
        If IsNothing(button) OrElse button.Name = "btn_search_khedma" Then
            If Is_Visit_Esal = True Or fat_info.Text = "esal_visit" Then
                XtraMessageBox.Show("عـذراً... لا يـمـكـن إضـافـة خـدمـات لإيـصـال الـزيـارة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            If Not MedicalOrderMode AndAlso selEiadaNo <= 0 Then
                XtraMessageBox.Show(Me, "اختر القسم في الفاتورة أولاً، ثم افتح خدماته.",
                                    "اختيار الخدمات", MessageBoxButtons.OK,
                                    MessageBoxIcon.Information)
                Return
            End If
            ' Lines added here are ordinary service lines, so any earlier visit-receipt flag and
            ' its label are cleared first.
            Is_Visit_Esal = False
            visit_type.Text = "فاتورة خدمة"
            visit_type.Visible = False
            ' The picker gets department selection and the global catalog only in medical order
            ' mode. Quick-picker mode is used only outside that mode and while QuickServicePanel
            ' is visible, and lab mode also needs quickServiceIsLab.
            Dim searchServicesForm = New FrmSearchAlkhadamat
            searchServicesForm.ServiceRequestMode = True
            searchServicesForm.AllowExecutingDepartmentSelection = MedicalOrderMode
            searchServicesForm.GlobalCatalogMode = MedicalOrderMode
            searchServicesForm.PromptForOptionalDoctor = False
            searchServicesForm.QuickPickerMode = Not MedicalOrderMode AndAlso QuickServicePanel IsNot Nothing AndAlso QuickServicePanel.Visible
            searchServicesForm.LaboratoryPickerMode = searchServicesForm.QuickPickerMode AndAlso quickServiceIsLab
            ' The header doctor is passed to the picker only when it may price lines, and never in
            ' AdmissionRoomChargeMode. Otherwise the picker receives "0" and an empty name.
            Dim canUseSelectedDoctor = (Not MedicalOrderMode OrElse DoctorHasPriceConfiguration(OBJ.ToDec(DocNo.Text))) AndAlso Not AdmissionRoomChargeMode
            searchServicesForm.SelectedEiadaTypeNo = EiadaTypeNo.Text
            searchServicesForm.SelectedEiadaNo = EiadaNo.Text
            searchServicesForm.SelectedDocNo = If(canUseSelectedDoctor, DocNo.Text, "0")
            searchServicesForm.SelectedEiadaTypeName = EiadaTypeName.Text
            searchServicesForm.SelectedEiadaName = EiadaName.Text
            searchServicesForm.SelectedDocName = If(canUseSelectedDoctor, DocName.Text, "")
            ' Finally disposes the picker on every Return taken inside this block.
            Try
                ' A queued quick service is accepted without a dialog. The modal picker opens only
                ' when no ItemID was passed. With a non-zero ItemID, neither happens and the
                ' picker's current values are read as they are.
                If quickServiceItemId > 0 Then
                    searchServicesForm.AcceptQuickService(quickServiceItemId)
                ElseIf ItemID = 0 Then
                    searchServicesForm.ShowDialog()
                End If

                ' With nothing picked, a caller with no user row or a non-doctor user must still
                ' have a department type. The next check requires a department for every caller.
                If searchServicesForm.SelectedLines.Count = 0 AndAlso (IsNothing(UserDr) OrElse UserDr("IsDoctor") = 0) Then
                    If IsDBNull(searchServicesForm.SelectedEiadaTypeNo) OrElse OBJ.ToDec(searchServicesForm.SelectedEiadaTypeNo) = 0 Then
                        Return
                    End If
                End If
                If searchServicesForm.SelectedLines.Count = 0 AndAlso
                   (IsDBNull(searchServicesForm.SelectedEiadaNo) OrElse OBJ.ToDec(searchServicesForm.SelectedEiadaNo) = 0) Then
                    Return
                End If
                ' A DBNull doctor aborts. A zero doctor is allowed, and the pricing below then
                ' keeps the base item price because every doctor branch needs a non-zero DocNo.
                If IsDBNull(searchServicesForm.SelectedDocNo) Then Return
                ' The picker's choices become the fallback for any item ID that has no per-line
                ' snapshot.
                selEiadaTypeNo = searchServicesForm.SelectedEiadaTypeNo
                selEiadaNo = searchServicesForm.SelectedEiadaNo
                selDocNo = searchServicesForm.SelectedDocNo
                selEiadaTypeName = searchServicesForm.SelectedEiadaTypeName
                selEiadaName = searchServicesForm.SelectedEiadaName
                selDocName = searchServicesForm.SelectedDocName
                If OBJ.ToDec(selDocNo) > 0 AndAlso Not DoctorHasPriceConfiguration(OBJ.ToDec(selDocNo)) Then
                    XtraMessageBox.Show("عـذراً... هـذا الـطـبـيـب غـيـر مـرتـبـط بـفـئـة سـعـريـة أو قـائـمـة أسـعـار", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
                dt = searchServicesForm.Rows
                If IsNothing(dt) Then
                    Return
                End If
                ' The duplicate check runs only for the quick panel's own picking, not for an
                ' accepted quick service. For example, if 5 are chosen and 2 are already on the
                ' invoice, the prompt reports 2. Its default is No, and any answer other than Yes
                ' keeps only the 3 new ones. If none are new, nothing is added.
                If quickServiceItemId = 0 AndAlso QuickServicePanel IsNot Nothing AndAlso QuickServicePanel.Visible Then
                    Dim newRowsOnly = New ArrayList
                    For Each rowItemId In dt
                        If Not QuickServiceAlreadyOnInvoice(OBJ.ToDec(rowItemId)) Then
                            newRowsOnly.Add(rowItemId)
                        End If
                    Next
                    If newRowsOnly.Count < dt.Count AndAlso
                       XtraMessageBox.Show(Me, (dt.Count - newRowsOnly.Count).ToString() & " من الخدمات المختارة موجودة في هذا الطلب. إضافتها مرة أخرى؟" & Environment.NewLine & "«لا» يضيف الخدمات الجديدة فقط.",
                                           "إضافة خدمات", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                        dt = newRowsOnly
                        If dt.Count = 0 Then Return
                    End If
                End If
                ' The snapshot is keyed by ItemID, so when two picked lines share an ItemID the
                ' later one wins.
                For Each attachment In searchServicesForm.SelectedLines
                    selectedLineSnapshot(attachment.ItemID) = attachment
                Next
            Finally
                searchServicesForm.Dispose()
            End Try
        ElseIf button.Name = "btn_search_item" Then
            If Is_Visit_Esal = True Or fat_info.Text = "esal_visit" Then
                XtraMessageBox.Show("عـذراً... لا يـمـكـن إضـافـة مـواد لإيـصـال الـزيـارة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            Is_Visit_Esal = False
            visit_type.Text = "فاتورة خدمة"
            visit_type.Visible = False
            Using searchItemForm = New FrmSearchItem
                searchItemForm.RememberStateKey = "FrmSickFatora"
                searchItemForm.MedicalRequestMode = True
                searchItemForm.HideFinancialValues = MedicalOrderMode
                searchItemForm.ShowDialog(Me)
                If OBJ.ToDec(searchItemForm.ItemID) = 0 Then
                    Return
                End If
                dt.Add(OBJ.ToDec(searchItemForm.ItemID))
            End Using
            selDocNo = 0
            selDocName = "بدون"
        ElseIf button.Name = "btn_kashf" Then
            If Is_Visit_Esal = False And fat_info.Text <> "esal_visit" Then
                If GridView1.RowCount > 0 Then
                    XtraMessageBox.Show("عـذراً... يـجـب حـذف الـخـدمـات الـسـابـقـة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
            End If
            clearExistingLines = True
            Is_Visit_Esal = True
            visit_type.Text = "كشف"
            visit_type.Visible = True
            visit_type.ForeColor = Color.LightCoral
            GridView1.Columns.ColumnByName("G_kmia").OptionsColumn.AllowFocus = False
            GridView1.Columns.ColumnByName("G_ItemSar").OptionsColumn.AllowFocus = False
            dt.Add(OBJ.ToDec(OBJ.GetValue("SELECT ItemID AS ItemID FROM TblDocEiada WHERE DocNo=" & OBJ.ToDec(DocNo.Text) & " AND EiadaNo=" & OBJ.ToDec(EiadaNo.Text), "ItemID")))
        ElseIf button.Name = "btn_morajaa" Then
            If Is_Visit_Esal = False And fat_info.Text <> "esal_visit" Then
                If GridView1.RowCount > 0 Then
                    XtraMessageBox.Show("عـذراً... يـجـب حـذف الـخـدمـات الـسـابـقـة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
            End If
            clearExistingLines = True
            Is_Visit_Esal = True
            visit_type.Text = "مراجعة"
            visit_type.Visible = True
            visit_type.ForeColor = Color.LightGreen
            GridView1.Columns.ColumnByName("G_kmia").OptionsColumn.AllowFocus = False
            GridView1.Columns.ColumnByName("G_ItemSar").OptionsColumn.AllowFocus = False
            dt.Add(OBJ.ToDec(OBJ.GetValue("SELECT ItemID FROM TblItem WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text) & " AND IsMorajaa=1", "ItemID")))
        ElseIf button.Name = "btn_hajez_mabdaie" Then
            If Is_Visit_Esal = False And fat_info.Text <> "esal_visit" Then
                If GridView1.RowCount > 0 Then
                    XtraMessageBox.Show("عـذراً... يـجـب حـذف الـخـدمـات الـسـابـقـة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
            End If
            clearExistingLines = True
            Is_Visit_Esal = True
            visit_type.Text = "حجز مبدئي"
            visit_type.Visible = True
            visit_type.ForeColor = Color.Orange
            GridView1.Columns.ColumnByName("G_kmia").OptionsColumn.AllowFocus = False
            GridView1.Columns.ColumnByName("G_ItemSar").OptionsColumn.AllowFocus = False
            dt.Add(OBJ.ToDec(OBJ.GetValue("SELECT ItemID AS ItemID FROM TblDocEiada WHERE DocNo=" & OBJ.ToDec(DocNo.Text) & " AND EiadaNo=" & OBJ.ToDec(EiadaNo.Text), "ItemID")))
        End If

        ' In room mode, the ItemID argument (the room item), the attached service items and a
        ' positive file-fee item are appended after whatever the branch above produced.
        If RoomId <> 0 Then
            dt.Add(ItemID)
            For Each attachedItemId In RoomChargeAttachedServiceItems()
                dt.Add(attachedItemId)
            Next
            Dim roomFileFeeItemId = RoomChargeFileFeeItem()
            If roomFileFeeItemId > 0 Then dt.Add(roomFileFeeItemId)
        End If
        Dim lineItemId As Integer = 0
        ' Rows are built with NewRow but held in pendingRows, so any Return inside the loop leaves
        ' khedmaDt unchanged. The batch is all-or-nothing.
        Dim pendingRows = New List(Of DataRow)
        For d As Integer = 0 To dt.Count - 1
            lineItemId = dt(d)
            ' A snapshot overrides the department and doctor for its own ID. These variables are
            ' not reset, so later IDs without a snapshot, such as room items, carry the last
            ' values forward.
            If selectedLineSnapshot.ContainsKey(lineItemId) Then
                Dim serviceLine = selectedLineSnapshot(lineItemId)
                selEiadaTypeNo = serviceLine.EiadaTypeNo
                selEiadaNo = serviceLine.EiadaNo
                selDocNo = serviceLine.DocNo
                selEiadaTypeName = serviceLine.EiadaTypeName
                selEiadaName = serviceLine.EiadaName
                selDocName = serviceLine.DocName
                If selDocNo > 0 AndAlso Not DoctorHasPriceConfiguration(selDocNo) Then
                    XtraMessageBox.Show("الطبيب المرتبط بالخدمة رقم " & lineItemId & " لا يملك إعداد تسعير. أضف إعداد التسعير ثم أعد اختيار هذه الخدمة.", "إضافة خدمات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
            End If
            ' One zero ID rejects the whole batch. The visit label is reset only when fat_info is
            ' "esal_visit".
            If lineItemId = 0 Then
                XtraMessageBox.Show(Me, "تحتوي المجموعة المختارة على خدمة غير صالحة. لم تُضف أي خدمة من هذه المجموعة.",
                                    "إضافة خدمات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If fat_info.Text = "esal_visit" Then
                    Is_Visit_Esal = False
                    visit_type.Text = ""
                    visit_type.Visible = False
                End If
                Return
            End If
            If OBJ.ToDec(EiadaTypeNo.Text) = 0 Then EiadaTypeName.SelectedIndex = OBJ.GetIndexOfItem(EiadaTypeName, EiadaTypeName.Text)
            If OBJ.ToDec(EiadaNo.Text) = 0 Then EiadaName.SelectedIndex = OBJ.GetIndexOfItem(EiadaName, EiadaName.Text)
            If OBJ.ToDec(DocNo.Text) = 0 Then DocName.SelectedIndex = OBJ.GetIndexOfItem(DocName, DocName.Text)
            ' Every line needs a department, because each price-list query below filters by
            ' EiadaNo.
            If OBJ.ToDec(selEiadaNo) = 0 Then
                XtraMessageBox.Show(Me, "تعذر تحديد القسم المنفذ للخدمة رقم " & lineItemId & ". لم تُضف أي خدمة من هذه المجموعة.",
                                    "إضافة خدمات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            ' The item's exam number, name and base price come from TblItem. If the item is
            ' missing, the batch stops and the visit label is cleared unconditionally.
            Dim Item_dt As DataTable = OBJ.GetDataTable("SELECT ExamNo, ItemName, ItemSar FROM TblItem WHERE ItemID=" & lineItemId)
            If IsNothing(Item_dt) OrElse Item_dt.Rows.Count = 0 Then
                XtraMessageBox.Show(Me, "تعذر تحميل الخدمة رقم " & lineItemId & ". لم تُضف أي خدمة من هذه المجموعة.",
                                    "إضافة خدمات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Is_Visit_Esal = False
                visit_type.Text = ""
                visit_type.Visible = False
                Return
            End If
            ' Defaults used when pricing is skipped: ExamNo 0, and price and patient amount zero.
            Dim ExamNo As Integer = 0
            Dim ItemSar As Object = OBJ.ToDec(0, "n3")
            Dim Kmia As Object = OBJ.ToDec(0, "n3")
            Dim ItemSar_p As String = "" : Dim ItemSar_c As String = ""
            Dim Almadfo As Object = OBJ.ToDec(0, "n3")
            If Not visit_type.Text = "حجز مبدئي" Then
                If Item_dt.Rows.Count > 0 Then
                    ' A DBNull ExamNo is written back as 0. With ExamNo 0, the TblItem base price
                    ' is used unchanged.
                    If IsDBNull(Item_dt.Rows(0).Item("ExamNo")) Then Item_dt.Rows(0).Item("ExamNo") = 0
                    ExamNo = OBJ.ToDec(Item_dt.Rows(0).Item("ExamNo"))
                    ItemSar = OBJ.ToDec(Item_dt.Rows(0).Item("ItemSar"))
                    ItemSar_p = OBJ.ToDec(Item_dt.Rows(0).Item("ItemSar"))
                    If ExamNo = 0 Then
                    Else
                        ' Doctor pricing tries the percentage category (PriceNo) first and the
                        ' exam price list (PriceExamNo) second. Rows(0) is read only when the
                        ' doctor number is non-zero.
                        Dim _CheckData As DataTable = GetHospitalDataTable("SELECT PriceNo, PriceExamNo FROM TblDoctor WHERE DocNo=" & OBJ.ToDec(selDocNo) & "")
                        If OBJ.ToDec(selDocNo) <> 0 AndAlso Not IsDBNull(_CheckData.Rows(0).Item("PriceNo")) Then
                            Dim PriceNisba_p As String = ""
                            ' A TblNisba percentage for this doctor, department and exam wins. If
                            ' it is zero, the doctor's category percentage is used. Each stored
                            ' value is cut at the first "%".
                            Dim _fields As Object = "SELECT PriceNisba FROM TblNisba a JOIN TblPrice b ON a.PriceNo=b.PriceNo WHERE DocNo=" & OBJ.ToDec(selDocNo) & " AND EiadaNo=" & OBJ.ToDec(selEiadaNo) & " AND ExamNo=" & ExamNo & ""
                            Dim _PriceNisba_p As String = GetHospitalValue(_fields, "PriceNisba").ToString.Split("%")(0)
                            If OBJ.ToDec(_PriceNisba_p) <> 0 Then
                                PriceNisba_p = OBJ.ToDec(_PriceNisba_p)
                            Else
                                Dim _fields2 As Object = "SELECT PriceNisba FROM TblDoctor a JOIN TblPrice b ON a.PriceNo=b.PriceNo WHERE DocNo=" & OBJ.ToDec(selDocNo) & ""
                                PriceNisba_p = GetHospitalValue(_fields2, "PriceNisba").ToString.Split("%")(0)
                            End If
                            Dim _CallNisba As String = GetHospitalValue("SELECT CallNisba FROM TblDoctor WHERE DocNo=" & OBJ.ToDec(selDocNo) & " ", "CallNisba").ToString.Split("%")(0)
                            ' The increases compound. For example, base 100 with a 20 percent
                            ' category gives 120. If the call box is checked and CallNisba is 10,
                            ' the result is 120 + 12 = 132.
                            If OBJ.ToDec(PriceNisba_p) > 0 Then
                                ItemSar_p = OBJ.ToDec(ItemSar_p) + OBJ.ToDec(ItemSar_p) * (OBJ.ToDec(PriceNisba_p) / 100)
                            End If
                            If ch_doc_call.Checked AndAlso OBJ.ToDec(_CallNisba) > 0 Then
                                ItemSar_p = OBJ.ToDec(ItemSar_p) + OBJ.ToDec(ItemSar_p) * (OBJ.ToDec(_CallNisba) / 100)
                            End If
                        ElseIf OBJ.ToDec(selDocNo) <> 0 AndAlso Not IsDBNull(_CheckData.Rows(0).Item("PriceExamNo")) Then
                            ' A zero price-list number, or no price for this department and exam,
                            ' stops the batch. Otherwise the list price replaces the base price,
                            ' and the call surcharge applies: for example, 80 with 25 percent
                            ' gives 100.
                            Dim PriceExamNo As Object = OBJ.ToDec(GetHospitalValue("SELECT PriceExamNo FROM TblDoctor WHERE DocNo=" & OBJ.ToDec(selDocNo), "PriceExamNo"))
                            If PriceExamNo = 0 Then
                                XtraMessageBox.Show("خـطـأ فـي الإعـدادات: قائمة أسعار الكشف غير مكتملة للطبيب المحدد" & vbNewLine &
                                                    "رقم الطبيب: " & selDocNo & vbNewLine &
                                                    "حدد قائمة أسعار الكشف من بطاقة الطبيب أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return
                            End If
                            Dim _fields As Object = "SELECT ItemSar FROM TblPriceExam WHERE PriceExamNo=" & OBJ.ToDec(PriceExamNo) & " AND EiadaNo=" & OBJ.ToDec(selEiadaNo) & " AND ExamNo=" & ExamNo & ""
                            ItemSar_p = GetHospitalValue(_fields, "ItemSar")
                            If ItemSar_p.Trim = "" Then
                                XtraMessageBox.Show("عـذراً... هـذه الـخـدمـة غـيـر مـدعـومـة لـهذا الـطـبـيـب", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return
                            End If
                            Dim _CallNisba As String = GetHospitalValue("SELECT CallNisba FROM TblDoctor WHERE DocNo=" & OBJ.ToDec(selDocNo) & " ", "CallNisba").ToString.Split("%")(0)
                            If ch_doc_call.Checked AndAlso OBJ.ToDec(_CallNisba) > 0 Then
                                ItemSar_p = OBJ.ToDec(ItemSar_p) + OBJ.ToDec(ItemSar_p) * (OBJ.ToDec(_CallNisba) / 100)
                            End If
                        End If
                        ' ItemSar_p started as the base price, so a doctor with neither setup
                        ' keeps the base price.
                        ItemSar = OBJ.ToDec(ItemSar_p)
                    End If
                End If
                ' Company pricing restarts from the TblItem base price, so any doctor percentage
                ' is dropped. ExamNo 0 keeps the base price and leaves Almadfo at zero.
                If ch_company.Checked Then
                    If Item_dt.Rows.Count > 0 Then
                        If IsDBNull(Item_dt.Rows(0).Item("ExamNo")) Then Item_dt.Rows(0).Item("ExamNo") = 0
                        ExamNo = OBJ.ToDec(Item_dt.Rows(0).Item("ExamNo"))
                        ItemSar_c = OBJ.ToDec(Item_dt.Rows(0).Item("ItemSar"))
                        If ExamNo <> 0 Then
                            ' The price list comes from the patient's own record. A zero list
                            ' number or a missing price stops the batch.
                            Dim PriceExamNo As Object = OBJ.ToDec(GetHospitalValue("SELECT PriceExamNo FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text), "PriceExamNo"))
                            If PriceExamNo = 0 Then
                                XtraMessageBox.Show(Me, "قائمة أسعار شركة المريض غير محددة للخدمة " & Item_dt.Rows(0).Item("ItemName").ToString.Trim & ". لم تُضف أي خدمة من هذه المجموعة.",
                                                    "إضافة خدمات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return
                            End If
                            Dim _fields As Object = "SELECT ItemSar FROM TblPriceExam WHERE PriceExamNo=" & OBJ.ToDec(PriceExamNo) & " AND EiadaNo=" & OBJ.ToDec(selEiadaNo) & " AND ExamNo=" & ExamNo & ""
                            ItemSar_c = GetHospitalValue(_fields, "ItemSar")
                            If ItemSar_c.Trim = "" Then
                                XtraMessageBox.Show("عـذراً... هـذه الـخـدمـة غـيـر مـدعـومـة لـشـركـة التـأمـيـن الـمحـددة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return
                            End If
                            ' The call surcharge is applied first, then the ComNisba share is
                            ' taken off to give Almadfo. For example, company price 200 with 10
                            ' percent call gives 220. A 30 percent ComNisba then makes Almadfo 220
                            ' − 66 = 154, while ItemSar stays 220.
                            Dim _fields_c As Object = "SELECT ComNisba FROM TblPriceExam WHERE PriceExamNo=" & OBJ.ToDec(PriceExamNo) & " AND EiadaNo=" & OBJ.ToDec(selEiadaNo) & " AND ExamNo=" & ExamNo & ""
                            Dim PriceComNisba As String = GetHospitalValue(_fields_c, "ComNisba").ToString.Split("%")(0)
                            Dim _CallNisba As String = GetHospitalValue("SELECT CallNisba FROM TblDoctor WHERE DocNo=" & OBJ.ToDec(selDocNo) & " ", "CallNisba").ToString.Split("%")(0)
                            If ch_doc_call.Checked AndAlso OBJ.ToDec(_CallNisba) > 0 Then
                                ItemSar_c = OBJ.ToDec(ItemSar_c) + OBJ.ToDec(ItemSar_c) * (OBJ.ToDec(_CallNisba) / 100)
                            End If
                            Almadfo = OBJ.ToDec(ItemSar_c - (OBJ.ToDec(ItemSar_c) * (OBJ.ToDec(OBJ.ToDec(PriceComNisba)) / 100)))
                        End If
                        ItemSar = ItemSar_c
                    End If
                End If
            End If
            ' Each column is first set to a default and then to its value. LineIndex continues
            ' after the existing grid rows unless they are being replaced. For example, with 3
            ' rows already present, the second pending row gets 3 + 1 + 1 = 5, and in visit mode
            ' the first row gets 1.
            Dim newRow As DataRow = khedmaDt.NewRow
            newRow("LineIndex") = 0
            newRow("LineIndex") = If(clearExistingLines, 0, GridView1.RowCount) + pendingRows.Count + 1
            newRow("EiadaTypeNo") = 0
            newRow("EiadaTypeNo") = selEiadaTypeNo
            newRow("EiadaTypeName") = ""
            newRow("EiadaTypeName") = selEiadaTypeName
            newRow("EiadaNo") = 0
            newRow("EiadaNo") = selEiadaNo
            newRow("EiadaName") = ""
            newRow("EiadaName") = selEiadaName
            newRow("DocNo") = 0
            newRow("DocNo") = OBJ.ToDec(selDocNo)
            newRow("DocName") = ""
            newRow("DocName") = selDocName
            newRow("ItemID") = 0
            newRow("ItemID") = OBJ.ToDec(lineItemId)
            newRow("ExamNo") = 0
            newRow("ExamNo") = OBJ.ToDec(ExamNo)
            newRow("ItemName") = ""
            newRow("ItemName") = Item_dt.Rows(0).Item("ItemName").ToString.Trim
            If lineItemId = 0 Then
                newRow("Kmia") = 1
            ElseIf RoomId = 0 OrElse OBJ.ToDec(lineItemId) = RoomId Then
                newRow("Kmia") = RoomKmia
            ElseIf RoomChargeAttachedQtyPerDay(lineItemId) > 0 Then
                newRow("Kmia") = RoomChargeAttachedQtyPerDay(lineItemId) * RoomChargeAttachedDays()
            Else
                newRow("Kmia") = 1
            End If
            ' In admission room-charge mode, a positive override replaces the computed price, but
            ' only on the room item.
            If AdmissionRoomChargeMode AndAlso RoomPriceOverride > 0 AndAlso OBJ.ToDec(lineItemId) = RoomId Then ItemSar = OBJ.ToDec(RoomPriceOverride, "n3")
            newRow("ItemSar") = 0
            newRow("ItemSar") = ItemSar
            newRow("Sum") = 0
            ' Sum is the price times the quantity set above, for example 132 × 2 = 264.
            newRow("Sum") = ItemSar * OBJ.ToDec(newRow("Kmia"))
            newRow("KhedmaDate") = Now
            newRow("Almadfo") = 0
            newRow("Almadfo") = Almadfo
            newRow("SumAlmadfo") = 0
            newRow("SumAlmadfo") = Almadfo
            pendingRows.Add(newRow)
        Next
        ' startRowIndex marks where this call's rows begin. If any add throws, rows are removed
        ' from the end back to that count, so the earlier lines survive, and the failure is shown
        ' before returning.
        Dim startRowIndex As Integer = khedmaDt.Rows.Count
        Try
            For Each row In pendingRows
                khedmaDt.Rows.Add(row)
            Next
        Catch addError As Exception
            While khedmaDt.Rows.Count > startRowIndex
                khedmaDt.Rows.RemoveAt(khedmaDt.Rows.Count - 1)
            End While
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إضافة جميع الخدمات المختارة.",
                                                       addError,
                                                       "FrmSickFatora.btn_search_khedma_Click",
                                                       Me,
                                                       "تعذر إضافة جميع الخدمات المختارة: " & addError.Message,
                                                       MessageBoxIcon.Exclamation,
                                                       "")
            Return
        End Try
        ' Old rows are removed only after all new rows have been added. Removing index 0
        ' startRowIndex times drops exactly the earlier rows; for example, with 2 old rows and 1
        ' new row, 2 removals leave the new row.
        If clearExistingLines Then
            For i As Integer = 1 To startRowIndex
                khedmaDt.Rows.RemoveAt(0)
            Next
        End If
        ' The grid is rebound and moved to the last added row. Only non-visit lines focus the
        ' quantity column, because the visit buttons made it non-focusable. The editor is then
        ' opened on the focused cell.
        GridControl1.RefreshDataSource()
        GridControl1.DataSource = khedmaDt
        GridControl1.Select()
        GridView1.MoveLast()
        If Not Is_Visit_Esal Then
            GridView1.FocusedColumn = GridView1.Columns.ColumnByName("G_kmia")
        End If
        GridView1.ShowEditor()
    End Sub

End Class
