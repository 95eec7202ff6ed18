' Drives a patient invoice form's item grid and its context menu. After any change in the row
' count, the row handler fills default cell values. It then splits each row's total into a doctor
' share, a deduction share and a clinic remainder, using percentages read from the hospital
' tables. From those sums it updates the totals, the discount controls and which header controls
' are locked. Context menu entries open item forms for the focused row or delete it. The payment
' method list and the deferred check box are kept in step, and the grid totals are recalculated
' when the method changes.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraSplashScreen
Imports ZaldaTor

Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs whenever rows are added or removed, and is also called directly by
    ''' PayMethod_SelectedIndexChanged. It walks every row once, normalising cells and summing the
    ''' shares, then refreshes the labels and controls from those sums.
    ''' </summary>
    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged
        Dim all_sum As Object = OBJ.ToDec(0, "n3") ' الاجمالى
        Dim all_sum_test As Object = OBJ.ToDec(0, "n3")
        Dim eiada_sum As Object = OBJ.ToDec(0, "n3") ' الاجمالى
        Dim doc_sum As Object = OBJ.ToDec(0, "n3")
        Dim mostatmer_sum As Object = OBJ.ToDec(0, "n3")

        For curRowHandle = 0 To GridView1.RowCount - 1
            ' A row that names a clinic or a doctor gets a quantity of 1 and zero amounts in any
            ' empty cell. A row with neither has its quantity and price cleared.
            If Not IsDBNull(GridView1.GetRowCellValue(curRowHandle, colEiadaNo)) Or Not IsDBNull(GridView1.GetRowCellValue(curRowHandle, colDocNo)) Then
                If IsDBNull(GridView1.GetRowCellValue(curRowHandle, G_kmia)) Then GridView1.SetRowCellValue(curRowHandle, G_kmia, 1)
                If IsDBNull(GridView1.GetRowCellValue(curRowHandle, G_ItemSar)) Then GridView1.SetRowCellValue(curRowHandle, G_ItemSar, 0)
                If IsDBNull(GridView1.GetRowCellValue(curRowHandle, G_sum)) Then GridView1.SetRowCellValue(curRowHandle, G_sum, 0)
                If IsDBNull(GridView1.GetRowCellValue(curRowHandle, G_almadfo)) Then GridView1.SetRowCellValue(curRowHandle, G_almadfo, 0)
                If IsDBNull(GridView1.GetRowCellValue(curRowHandle, G_sum_almadfo)) Then GridView1.SetRowCellValue(curRowHandle, G_sum_almadfo, 0)

            Else
                GridView1.SetRowCellValue(curRowHandle, G_kmia, DBNull.Value)
                GridView1.SetRowCellValue(curRowHandle, G_ItemSar, DBNull.Value)
            End If

            ' Only rows with a total take part in the gross sum. The second sum collects the paid
            ' amount column from those same rows.
            If IsDBNull(GridView1.GetRowCellValue(curRowHandle, G_sum)) Then
            Else
                all_sum += OBJ.ToDec(GridView1.GetRowCellValue(curRowHandle, G_sum))
                all_sum_test += OBJ.ToDec(GridView1.GetRowCellValue(curRowHandle, G_sum_almadfo))
            End If

            Dim Eiada_No As Object = OBJ.ToDec(OBJ.ToDec(GridView1.GetRowCellValue(curRowHandle, colEiadaNo)))
            Dim Doc_No As Object = OBJ.ToDec(OBJ.ToDec(GridView1.GetRowCellValue(curRowHandle, colDocNo)))
            Dim Exam_No As Object = OBJ.ToDec(GridView1.GetRowCellValue(curRowHandle, G_exam_no))
            ' The doctor's price settings decide where the percentage comes from. A PriceNo means
            ' a per-doctor, per-clinic, per-exam rate in TblNisba. Failing that, a PriceExamNo
            ' means a rate from TblPriceExam.
            Dim dts As DataTable = GetHospitalDataTable("SELECT PriceNo, PriceExamNo FROM TblDoctor WHERE DocNo=" & Doc_No & "")

            Dim Alnisba_Doctor As String = ""
            If Doc_No <> 0 Then
                If Not IsDBNull(dts.Rows(0)("PriceNo")) Then
                    Dim Sel_Doc_Nisba As Object = "SELECT Alnisba FROM TblNisba WHERE DocNo=" & Doc_No & " AND EiadaNo=" & Eiada_No & " AND ExamNo=" & Exam_No & " "
                    ' Stored rates may carry a percent sign, and Split("%")(0) keeps only the
                    ' number before it, so "15%" becomes "15".
                    Alnisba_Doctor = GetHospitalValue(Sel_Doc_Nisba, "Alnisba").ToString.Split("%")(0)
                    If Alnisba_Doctor.Trim = "" Then
                        ' If no specific rate row exists for this clinic and exam, the doctor's
                        ' general DocNisba is used.
                        Alnisba_Doctor = GetHospitalValue("SELECT DocNisba FROM TblDoctor WHERE DocNo=" & Doc_No & " ", "DocNisba").ToString.Split("%")(0)
                    End If
                Else
                    If Not IsDBNull(dts.Rows(0)("PriceExamNo")) Then
                        Dim PriceExamNo As Object = OBJ.ToDec(GetHospitalValue("SELECT PriceExamNo FROM TblDoctor WHERE DocNo=" & Doc_No, "PriceExamNo"))
                        If PriceExamNo = 0 Then
                            ' A zero price exam number leaves the whole handler at once. The rows
                            ' after this one and the labels below are then not updated on this
                            ' pass.
                            Exit Sub
                        Else
                            Dim Sel_Doc_Nisba_Exam As Object = "SELECT DocNisba FROM TblPriceExam WHERE PriceExamNo=" & OBJ.ToDec(PriceExamNo) & " AND EiadaNo=" & Eiada_No & " AND ExamNo=" & Exam_No & ""
                            Alnisba_Doctor = GetHospitalValue(Sel_Doc_Nisba_Exam, "DocNisba").ToString.Split("%")(0)
                        End If
                    End If
                End If

            End If


            ' The call percentage is read for every row but is only used when ch_doc_call is
            ' checked.
            Dim AlnisbaCall_Doctor As String = GetHospitalValue("SELECT DocCallNisba FROM TblDoctor WHERE DocNo=" & Doc_No & " ", "DocCallNisba").ToString.Split("%")(0)

            If Alnisba_Doctor.Trim = "" Then
                ' This last fallback takes the doctor number from the cell's display text rather
                ' than its value.
                Dim Doc__No As Object = OBJ.ToDec(GridView1.GetRowCellDisplayText(curRowHandle, colDocNo))
                Dim Sel_Doc_Nisba As Object = "SELECT DocNisba FROM TblDoctor WHERE DocNo=" & Doc__No & " "
                Alnisba_Doctor = GetHospitalValue(Sel_Doc_Nisba, "DocNisba").ToString.Split("%")(0)

            End If

            If ch_doc_call.Checked = True Then
                ' With calls enabled the two rates add, so 15 and 5 give a doctor rate of 20.
                Alnisba_Doctor = OBJ.ToDec(Alnisba_Doctor) + OBJ.ToDec(AlnisbaCall_Doctor)
            End If

            ' The doctor share is the row total times the rate over 100. For example, a total of
            ' 200 at 15 gives 30.
            Dim all_doc_tab_sar As Object = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, curRowHandle, G_sum)) * (OBJ.ToDec(Alnisba_Doctor) / 100)

            ' The deduction settings come from the clinic row in TblEiada, keyed by the clinic
            ' column's display text.
            Dim Eiada_Number As Object = OBJ.ToDec(GridView1.GetRowCellDisplayText(curRowHandle, colEiadaNo))
            Dim Sel_Mostatmer_No As Object = "SELECT MostatmerNum FROM TblEiada WHERE EiadaNo=" & Eiada_Number
            Dim Mostatmer_No As Object = OBJ.ToDec(GetHospitalValue(Sel_Mostatmer_No, "MostatmerNum"))
            Dim Sel_Mostatmer_Nisba As Object = "SELECT MostatmerNisba FROM TblEiada WHERE EiadaNo=" & Eiada_Number
            Dim Alkhasm_mostatmer As String = GetHospitalValue(Sel_Mostatmer_Nisba, "MostatmerNisba").ToString.Split("%")(0)

            Dim all_ksm_mostatmer_sar As Object = OBJ.ToDec(0)


            Dim SelRowTotal As Object = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, curRowHandle, G_sum))
            ' A deduction applies only when the clinic's MostatmerNum is non-zero. It is taken
            ' from what remains after the doctor share, so with 200, 30 and 10 percent it is (200
            ' - 30) * 0.10 = 17.
            If Mostatmer_No <> 0 Then
                all_ksm_mostatmer_sar = (SelRowTotal - all_doc_tab_sar) * (OBJ.ToDec(Alkhasm_mostatmer) / 100)
            End If
            ' The clinic keeps the rest. Continuing the example, 200 - (17 + 30) = 153 goes to
            ' eiada_sum, 30 to doc_sum and 17 to mostatmer_sum.
            SelRowTotal -= (all_ksm_mostatmer_sar + all_doc_tab_sar)
            eiada_sum += SelRowTotal
            doc_sum += all_doc_tab_sar
            mostatmer_sum += all_ksm_mostatmer_sar
        Next

        all_eiada_sar.Text = Format(eiada_sum, "n3")
        all_doc_sar.Text = Format(doc_sum, "n3")
        all_mostatmer_sar.Text = Format(mostatmer_sum, "n3")

        ' The distinct doctor and clinic pairs present in the grid decide whether a discount may
        ' be entered.
        Dim dt = OBJ.GetDtFromGridView(GridView1).DefaultView.ToTable(True, "DocNo", "EiadaNo")
        ' With more than one distinct pair, the discount is reset to zero and the type is taken
        ' from the user settings. All three discount controls end up disabled. With zero pairs or
        ' exactly one pair they are enabled.
        If (IsNothing(dt) OrElse dt.Rows.Count <> 1) AndAlso dt.Rows.Count <> 0 Then
            alkhasm.Text = OBJ.ToDec(0, "n3")
            If IsNothing(UserDr) OrElse UserDr("AlkhasmType") = 0 Then
                alkhasm_type.SelectedIndex = 0
                alkhasm_type.Enabled = True
            Else
                alkhasm_type.SelectedIndex = UserDr("AlkhasmType")
                alkhasm_type.Enabled = False
            End If
            alkhasm.Enabled = False
            alkhasm_nisba.Enabled = False
            alkhasm_type.Enabled = False
        Else
            alkhasm.Enabled = True
            alkhasm_nisba.Enabled = True
            alkhasm_type.Enabled = True
        End If

        ' The tag holds the gross total for private patients and the paid-column total for company
        ' patients. When neither box is checked it keeps its previous value.
        If ch_private.Checked Then
            total_almadfo.Tag = Format(all_sum, "n3")
        ElseIf ch_company.Checked Then
            total_almadfo.Tag = Format(all_sum_test, "n3")
        End If

        total.Text = OBJ.ToDec(0, "n3")

        total.Text = Format(all_sum, "n3")

        ' Once any row exists, the header selections are locked so rows cannot be mixed with a
        ' different clinic or doctor. An empty grid unlocks them, and Group_2 opens only when a
        ' company number is set.
        If GridView1.RowCount > 0 Then
            Group_2.Enabled = False
            ch_doc_call.Enabled = False
            EiadaTypeName.Enabled = False
            EiadaName.Enabled = False
            DocName.Enabled = False
        Else
            If OBJ.ToDec(ComNo.Text) = 0 Then
                Group_2.Enabled = False
            Else
                Group_2.Enabled = True
            End If
            ch_doc_call.Enabled = True
            EiadaTypeName.Enabled = True
            EiadaName.Enabled = True
            DocName.Enabled = True
        End If
        ' Renumbers the sequence column 1 to n after every change, so deletions leave no gaps.
        For rr = 0 To GridView1.RowCount - 1
            GridView1.SetRowCellValue(rr, G_i, rr + 1)
        Next
        ' An empty grid resets the invoice to a fresh state. This clears the discount, the visit
        ' flag and the visit labels, and reopens the quantity column. The price column is reopened
        ' only for user 0 or users allowed to change prices.
        If GridView1.RowCount = 0 Then
            alkhasm.Text = OBJ.ToDec(0, "n3")
            If IsNothing(UserDr) OrElse UserDr("AlkhasmType") = 0 Then
                alkhasm_type.SelectedIndex = 0
                alkhasm_type.Enabled = True
            Else
                alkhasm_type.SelectedIndex = UserDr("AlkhasmType")
                alkhasm_type.Enabled = False
            End If

            Is_Visit_Esal = False

            fat_info.Text = ""
            visit_type.Text = ""
            visit_type.Visible = False
            GridView1.Columns.ColumnByName("G_kmia").OptionsColumn.AllowFocus = True
            If User = 0 OrElse UserDr("ChangeSarPay") = 1 Then
                GridView1.Columns.ColumnByName("G_ItemSar").OptionsColumn.AllowFocus = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' When focus moves to a row, its price and total are rewritten with three-decimal formatting
    ''' and its quantity with "0.000". A negative handle, such as a group or new-item row, is
    ''' ignored.
    ''' </summary>
    Private Sub GridView1_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged

        If GridView1.RowCount = 0 Or e.FocusedRowHandle < 0 Then Exit Sub
        GridView1.SetRowCellValue(e.FocusedRowHandle, G_ItemSar, OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, e.FocusedRowHandle, G_ItemSar), "n3"))
        GridView1.SetRowCellValue(e.FocusedRowHandle, G_sum, OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, e.FocusedRowHandle, G_sum), "n3"))
        GridView1.SetRowCellValue(e.FocusedRowHandle, G_kmia, OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, e.FocusedRowHandle, G_kmia), "0.000"))
    End Sub

    Private Sub gridView1_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles GridView1.PopupMenuShowing
        ' The menu opens only when the right-click lands on a data row.
        If e.HitInfo.InRow Then
            Me.PopupMenu1.ShowPopup(MousePosition)
        End If

    End Sub

    ''' <summary>
    ''' Opens the item card for the focused row, but only outside medical order mode and for
    ''' non-doctor users. The row must also be an item rather than an exam, with a non-zero item ID.
    ''' </summary>
    Private Sub Bar_item_card_ItemClick(sender As Object, e As ItemClickEventArgs) Handles Bar_item_card.ItemClick
        If Me.MedicalOrderMode OrElse MedicalFinancialVisibility.IsDoctorUser() Then Exit Sub

        If Not IsNothing(GridView1.GetFocusedRowCellValue(G_exam_no)) AndAlso OBJ.ToDec(GridView1.GetFocusedRowCellValue(G_exam_no)) <> 0 Then Exit Sub

        ' Users without settings, or with BarItem set to 1, may open the card. Everyone else gets
        ' the permission message.
        If IsNothing(UserDr) OrElse UserDr("BarItem") = 1 Then
            If Not IsNothing(GridView1.GetFocusedRowCellValue(colItemID)) AndAlso OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID)) <> 0 Then
                SplashScreenManager.ShowDefaultWaitForm()
                ' The card opens as an MDI child of the main form, so it does not block the
                ' invoice.
                Dim Frm As New FrmItem With {.ItemID = GridView1.GetFocusedRowCellValue(colItemID)}
                Frm.MdiParent = FrmMain

                Frm.Show()
            End If
        Else
            XtraMessageBox.Show("لـيـس لـديـك الـصـلاحـيـات الـلازمـة, للمـزيد مـن الـمـعلـومـات إتـصـل بـمـشـرف الـنـظـام", "الأمـأن", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Shows the stock movement of the focused item in a modal dialog and disposes of it
    ''' afterwards. Exam rows and rows without an item are skipped, as in the card handler.
    ''' </summary>
    Private Sub Bar_makhzon_haraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles Bar_makhzon_haraka.ItemClick
        If Me.MedicalOrderMode OrElse MedicalFinancialVisibility.IsDoctorUser() Then Exit Sub

        If Not IsNothing(GridView1.GetFocusedRowCellValue(G_exam_no)) AndAlso OBJ.ToDec(GridView1.GetFocusedRowCellValue(G_exam_no)) <> 0 Then Exit Sub
        If Not IsNothing(GridView1.GetFocusedRowCellValue(colItemID)) AndAlso OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID)) <> 0 Then

            Dim Frm As New FrmMakhzonHaraka With {.MinimizeBox = False}
            Frm.ItemID = GridView1.GetFocusedRowCellValue(colItemID)
            Frm.ShowDialog()
            Frm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Same guards as the stock movement entry, but it opens the item movement dialog.
    ''' </summary>
    Private Sub Bar_item_haraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles Bar_item_haraka.ItemClick
        If Me.MedicalOrderMode OrElse MedicalFinancialVisibility.IsDoctorUser() Then Exit Sub

        If Not IsNothing(GridView1.GetFocusedRowCellValue(G_exam_no)) AndAlso OBJ.ToDec(GridView1.GetFocusedRowCellValue(G_exam_no)) <> 0 Then Exit Sub
        If Not IsNothing(GridView1.GetFocusedRowCellValue(colItemID)) AndAlso OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID)) <> 0 Then


            Dim Frm As New FrmItemHaraka With {.MinimizeBox = False}
            Frm.ItemID = GridView1.GetFocusedRowCellValue(colItemID)
            Frm.ShowDialog()
            Frm.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Deletes the focused item row.
    ''' </summary>
    Private Sub Bar_item_delete_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles Bar_item_delete.ItemClick

        If IsNothing(GridView1.GetFocusedRowCellValue(colItemID)) OrElse OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID)) = 0 Then Exit Sub
        Dim Name_Item As String = GridView1.GetFocusedRowCellDisplayText(colItemID)


        ' Removing the last row of an invoice that already has an ID goes through BtnDelete_Click
        ' instead. An unsaved invoice just loses the row.
        If GridView1.RowCount = 1 Then
            If Val(FatoraID.Text) = 0 Then
                GridView1.DeleteRow(GridView1.FocusedRowHandle)
            Else
                BtnDelete_Click(Nothing, Nothing)
            End If
        Else
            GridView1.DeleteRow(GridView1.FocusedRowHandle)
        End If
        ' Accepting changes drops the deleted rows from khedmaDt so they are no longer held as
        ' pending deletions.
        khedmaDt.AcceptChanges()

    End Sub

    ''' <summary>
    ''' Index 1 of the payment method means deferred payment. The totals are then recalculated
    ''' because the tag total depends on form state.
    ''' </summary>
    Private Sub PayMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PayMethod.SelectedIndexChanged
        ChAjel.Checked = PayMethod.SelectedIndex = 1
        Me.GridView1_RowCountChanged(Nothing, Nothing)
    End Sub

    Private Sub ChAjel_CheckedChanged(sender As Object, e As EventArgs) Handles ChAjel.CheckedChanged
        ' Acts only when the user toggled the box. This stops the assignment in
        ' PayMethod_SelectedIndexChanged from feeding back into the list.
        If Not ChAjel.Focused Then Exit Sub

        Dim payIndex As Integer = If(ChAjel.Checked, 1, 0)
        If PayMethod.SelectedIndex <> payIndex Then
            PayMethod.SelectedIndex = payIndex
        End If
    End Sub

    ''' <summary>
    ''' The deferred check box is enabled or disabled together with the payment method list.
    ''' </summary>
    Private Sub PayMethod_EnabledChanged(sender As Object, e As EventArgs) Handles PayMethod.EnabledChanged
        ' في نموذج فاتورة المريض
        ChAjel.Enabled = PayMethod.Enabled
    End Sub


End Class
