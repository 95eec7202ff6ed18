' Handles the per-row rules of an invoice grid for a sick record. ValidateRow fills blank fields
' on a new row from the header editors, recomputes G_sum and rejects rows with required display
' text missing. CellValueChanged reacts to edits of G_kmia or G_ItemSar. It clamps those values,
' then makes two passes over every row. The first pass prices each row into G_almadfo and
' G_sum_almadfo. The second splits each row's G_sum into doctor, mostatmer and remainder shares
' and writes the form totals. The shared Skip_Event flag stops the handler from re-entering itself
' while it corrects cells.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs when the user leaves a row. For a new row it copies missing EiadaType, Eiada and Doc
    ''' fields from the header editors, and then validates any row.
    ''' </summary>
    Private Sub GridView1_ValidateRow(sender As Object, e As ValidateRowEventArgs) Handles GridView1.ValidateRow
        Try
            ' Defaults are applied only to the new-item row, so existing rows keep their stored
            ' values even when blank.
            If GridView1.IsNewItemRow(e.RowHandle) Then
                If IsDBNull(GridView1.GetRowCellValue(e.RowHandle, colEiadaTypeName)) OrElse GridView1.GetRowCellValue(e.RowHandle, colEiadaTypeName).ToString.Trim() = "" Then
                    Dim code As Object = OBJ.ToDec(EiadaTypeNo.Text)
                    Dim name As String = EiadaTypeName.Text
                    GridView1.SetRowCellValue(e.RowHandle, colEiadaTypeNo, (code))
                    GridView1.SetRowCellValue(e.RowHandle, colEiadaTypeName, name)
                End If
                If IsDBNull(GridView1.GetRowCellValue(e.RowHandle, colEiadaName)) OrElse GridView1.GetRowCellValue(e.RowHandle, colEiadaName).ToString.Trim() = "" Then
                    Dim code As Object = OBJ.ToDec(EiadaNo.Text)
                    Dim name As String = EiadaName.Text
                    GridView1.SetRowCellValue(e.RowHandle, colEiadaNo, code)
                    GridView1.SetRowCellValue(e.RowHandle, colEiadaName, name)
                End If
                ' Unlike the two blocks above, a blank DocName editor is replaced with a fixed
                ' placeholder name. This keeps the required-field check below from rejecting the
                ' row for that reason alone.
                If IsDBNull(GridView1.GetRowCellValue(e.RowHandle, colDocName)) OrElse GridView1.GetRowCellValue(e.RowHandle, colDocName).ToString.Trim() = "" Then
                    Dim code As Object = OBJ.ToDec(DocNo.Text)
                    Dim name As String = DocName.Text
                    If name = "" Then name = "بدون"
                    GridView1.SetRowCellValue(e.RowHandle, colDocNo, code)
                    GridView1.SetRowCellValue(e.RowHandle, colDocName, name)
                End If
            End If

            ' Display text is used here rather than raw values, so a lookup column counts as empty
            ' when its value has no displayable entry.
            Dim G_eiada_no As String = GridView1.GetRowCellDisplayText(e.RowHandle, colEiadaNo)
            Dim G_eiada_name As String = GridView1.GetRowCellDisplayText(e.RowHandle, colEiadaName)
            Dim G_doc_no As String = GridView1.GetRowCellDisplayText(e.RowHandle, colDocNo)
            Dim G_doc_name As String = GridView1.GetRowCellDisplayText(e.RowHandle, colDocName)
            Dim G_exm_no As String = GridView1.GetRowCellDisplayText(e.RowHandle, G_exam_no)
            Dim G_item_name As String = GridView1.GetRowCellDisplayText(e.RowHandle, colItemName)

            Dim row_kmia As Object = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, e.RowHandle, G_kmia))
            Dim row_ItemSar As Object = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, e.RowHandle, G_ItemSar))

            ' G_sum is recomputed on every validation, for example G_kmia 2 and G_ItemSar 50 give
            ' 100.
            GridView1.SetRowCellValue(e.RowHandle, G_sum, row_kmia * row_ItemSar)

            ' Any blank required display text marks the row invalid without an ErrorText. The
            ' grid's default invalid-row handling then applies.
            If IsDBNull(G_eiada_no) OrElse G_eiada_no = "" OrElse
               IsDBNull(G_eiada_name) OrElse G_eiada_name = "" OrElse
               IsDBNull(G_doc_no) OrElse G_doc_no = "" OrElse
               IsDBNull(G_doc_name) OrElse G_doc_name = "" OrElse
              IsDBNull(G_exm_no) OrElse G_exm_no = "" OrElse
                IsDBNull(G_item_name) OrElse G_item_name = "" Then
                e.Valid = False
            End If

        Catch ex As Exception
            ' Any exception during validation also blocks the row, and its message is shown as the
            ' row error.
            e.Valid = False
            e.ErrorText = ex.Message
        End Try


    End Sub

    ''' <summary>
    ''' Recomputes pricing and totals for the whole grid whenever G_kmia or G_ItemSar changes, not
    ''' only for the edited row.
    ''' </summary>
    Private Sub GridView1_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView1.CellValueChanged

        Try
            ' Skip_Event is set while this handler writes corrections itself, so those nested
            ' change events return at once.
            If Skip_Event Then Exit Sub
            If e.Column.Name = "G_kmia" Or e.Column.Name = "G_ItemSar" Or e.Column.Name = "G_ItemSar" Then

                ' A G_kmia of 0 is forced to 1 and a negative G_ItemSar to 0. This happens before
                ' the loops so every sum below uses the corrected values.
                If GridView1.GetRowCellValue(e.RowHandle, G_kmia) = 0 Or
                    GridView1.GetRowCellValue(e.RowHandle, G_ItemSar) < 0 Then
                    Skip_Event = True
                    If GridView1.GetRowCellValue(e.RowHandle, G_kmia) = 0 Then GridView1.SetRowCellValue(e.RowHandle, G_kmia, 1)
                    If GridView1.GetRowCellValue(e.RowHandle, G_ItemSar) < 0 Then GridView1.SetRowCellValue(e.RowHandle, G_ItemSar, 0)
                    Skip_Event = False
                End If

                ' First pass: G_almadfo is the item price after adding the doctor call percentage
                ' and removing the ComNisba percentage. Rows with exam number 0, or a sick record
                ' whose PriceExamNo is 0, get 0.
                For index As Integer = 0 To GridView1.RowCount - 1

                    GridView1.SetRowCellValue(index, G_sum, OBJ.ToDec(GridView1.GetRowCellValue(index, G_kmia) * OBJ.ToDec(GridView1.GetRowCellValue(index, G_ItemSar)), "n3"))
                    Dim G_sum_row As Object = OBJ.ToDec(GridView1.GetRowCellValue(index, G_kmia) * OBJ.ToDec(GridView1.GetRowCellValue(index, G_ItemSar)), "n3")
                    Dim r_eiada_no As Object = OBJ.ToDec(OBJ.ToDec(GridView1.GetRowCellValue(index, colEiadaNo)))
                    Dim r_doc_no As Object = OBJ.ToDec(OBJ.ToDec(GridView1.GetRowCellValue(index, colDocNo)))
                    Dim r_exam_no As Object = OBJ.ToDec(GridView1.GetRowCellValue(index, G_exam_no))
                    Dim r_price_item As Object = OBJ.ToDec(GridView1.GetRowCellValue(index, G_ItemSar))


                    Dim r_total_price_doc As Object = OBJ.ToDec(0, "n3")
                    Dim r_total_price_doc_with_addtioin As Object = OBJ.ToDec(0, "n3")

                    If r_exam_no <> 0 Then
                        Dim r_price_exam_no As Object = OBJ.ToDec(GetHospitalValue("SELECT PriceExamNo FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text), "PriceExamNo"))
                        If r_price_exam_no <> 0 Then
                            Dim str_comisn As Object = "SELECT ComNisba FROM TblPriceExam WHERE PriceExamNo=" & OBJ.ToDec(r_price_exam_no) & " AND EiadaNo=" & r_eiada_no & " AND ExamNo=" & r_exam_no & ""
                            ' Split("%")(0) keeps the text before any percent sign, so "20%"
                            ' becomes "20".
                            Dim com_nisba As String = GetHospitalValue(str_comisn, "ComNisba").ToString.Split("%")(0)

                            Dim str_doc_nisb As String = GetHospitalValue("SELECT CallNisba FROM TblDoctor WHERE DocNo=" & r_doc_no & " ", "CallNisba").ToString.Split("%")(0)
                            If ch_doc_call.Checked AndAlso OBJ.ToDec(str_doc_nisb) > 0 Then
                                r_price_item += r_price_item * (OBJ.ToDec(str_doc_nisb) / 100)
                            End If
                            ' Example: price 100 with CallNisba 10 and ch_doc_call checked becomes
                            ' 110. A ComNisba of 20 then gives 110 - 22 = 88.
                            r_total_price_doc_with_addtioin = OBJ.ToDec(r_price_item - (r_price_item * (OBJ.ToDec(com_nisba) / 100)))
                        End If

                    End If
                    GridView1.SetRowCellValue(index, G_almadfo, Format(r_total_price_doc_with_addtioin, "n3"))
                    ' With G_kmia 2, the 88 above gives a G_sum_almadfo of 176.
                    GridView1.SetRowCellValue(index, G_sum_almadfo, OBJ.ToDec(GridView1.GetRowCellValue(index, G_kmia) * OBJ.ToDec(GridView1.GetRowCellValue(index, G_almadfo)), "n3"))

                Next

                Dim tot_eiada As Object = OBJ.ToDec(0, "n3")
                Dim tot_eiada_almadfo As Object = OBJ.ToDec(0, "n3")
                Dim tot_doc As Object = OBJ.ToDec(0, "n3")
                Dim tot_ameel As Object = OBJ.ToDec(0, "n3")
                Dim tot_mostatmer As Object = OBJ.ToDec(0, "n3")

                ' Second pass: the totals depend on G_sum and G_sum_almadfo values written by the
                ' first pass, so the two loops must stay in this order.
                For index As Integer = 0 To GridView1.RowCount - 1
                    tot_eiada += OBJ.ToDec(GridView1.GetRowCellValue(index, G_sum))
                    tot_eiada_almadfo += OBJ.ToDec(GridView1.GetRowCellValue(index, G_sum_almadfo))

                    Dim r_eiada_no As Object = OBJ.ToDec(OBJ.ToDec(GridView1.GetRowCellValue(index, colEiadaNo)))
                    Dim r_doc_no As Object = OBJ.ToDec(OBJ.ToDec(GridView1.GetRowCellValue(index, colDocNo)))
                    Dim r_exam_no As Object = OBJ.ToDec(GridView1.GetRowCellValue(index, G_exam_no))

                    Dim r_total_price_doc As Object

                    Dim dt_docs_data As DataTable = GetHospitalDataTable("SELECT PriceNo, PriceExamNo FROM TblDoctor WHERE DocNo=" & r_doc_no & "")
                    Dim str_ameelnisba As String = ""
                    ' A doctor with a PriceNo takes its percentage from TblNisba for the doctor,
                    ' eiada and exam. It falls back to the doctor's own DocNisba when that lookup
                    ' is blank. Otherwise a PriceExamNo doctor uses DocNisba from TblPriceExam.
                    ' With neither, the percentage stays empty.
                    If r_doc_no <> 0 AndAlso Not IsDBNull(dt_docs_data.Rows(0)("PriceNo")) Then
                        Dim str As Object = "SELECT Alnisba FROM TblNisba WHERE DocNo=" & r_doc_no & " AND EiadaNo=" & r_eiada_no & " AND ExamNo=" & r_exam_no & " "
                        str_ameelnisba = GetHospitalValue(str, "Alnisba").ToString.Split("%")(0)
                        If str_ameelnisba.Trim = "" Then
                            str_ameelnisba = GetHospitalValue("SELECT DocNisba FROM TblDoctor WHERE DocNo=" & r_doc_no & " ", "DocNisba").ToString.Split("%")(0)
                        End If
                    ElseIf r_doc_no <> 0 AndAlso Not IsDBNull(dt_docs_data.Rows(0)("PriceExamNo")) Then
                        Dim r_PriceExamNo As Object = OBJ.ToDec(GetHospitalValue("SELECT PriceExamNo FROM TblDoctor WHERE DocNo=" & r_doc_no, "PriceExamNo"))
                        If r_PriceExamNo = 0 Then
                            DevExpress.XtraEditors.XtraMessageBox.Show(
                            "خـطـأ فـي الإعـدادات: قائمة أسعار الكشف غير مكتملة للطبيب المحدد في أحد بنود الفاتورة" & vbCrLf &
                            "رقم الطبيب: " & r_doc_no & vbCrLf &
                            "حدد قائمة أسعار الكشف من بطاقة الطبيب أولاً ثم أعد المحاولة",
                             "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            ' Leaving here skips the label and total updates. The per-row cells
                            ' already written by the first pass keep their new values.
                            Exit Sub
                        End If

                        Dim str As Object = "SELECT DocNisba FROM TblPriceExam WHERE PriceExamNo=" & OBJ.ToDec(r_PriceExamNo) & " AND EiadaNo=" & r_eiada_no & " AND ExamNo=" & r_exam_no & ""

                        str_ameelnisba = GetHospitalValue(str, "DocNisba").ToString.Split("%")(0)
                    End If
                    Dim str_docnisb As String = GetHospitalValue("SELECT DocCallNisba FROM TblDoctor WHERE DocNo=" & r_doc_no & " ", "DocCallNisba").ToString.Split("%")(0)
                    If ch_doc_call.Checked Then
                        ' With ch_doc_call checked, the doctor's DocCallNisba is added to the
                        ' percentage, for example 30 plus 5 gives 35.
                        str_ameelnisba = OBJ.ToDec(str_ameelnisba) + OBJ.ToDec(str_docnisb)
                    End If

                    ' Example: G_sum 100 with a percentage of 30 gives a doctor share of 30.
                    r_total_price_doc = (OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, index, G_sum))) * (OBJ.ToDec(str_ameelnisba) / 100)

                    Dim str_mostatmer_no As Object = OBJ.ToDec(GridView1.GetRowCellDisplayText(index, colEiadaNo))

                    Dim str_mostatmerNum As Object = "SELECT MostatmerNum FROM TblEiada WHERE EiadaNo=" & str_mostatmer_no

                    Dim mostatmer_num As Object = OBJ.ToDec(GetHospitalValue(str_mostatmerNum, "MostatmerNum"))
                    Dim str_thisEiada As Object = "SELECT MostatmerNisba FROM TblEiada WHERE EiadaNo=" & str_mostatmer_no

                    Dim str_mostatmer_nisba As String = GetHospitalValue(str_thisEiada, "MostatmerNisba").ToString.Split("%")(0)

                    Dim total_almstmer_nisba As Object = OBJ.ToDec(0)
                    Dim total_edf As Object = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, index, G_sum))
                    ' The mostatmer share applies only when the eiada's MostatmerNum is nonzero.
                    ' It is taken from what remains after the doctor share: (100 - 30) * 10 / 100
                    ' = 7.
                    If mostatmer_num <> 0 Then
                        total_almstmer_nisba = ((total_edf - r_total_price_doc) * (OBJ.ToDec(str_mostatmer_nisba) / 100))
                    End If
                    ' The remainder kept in tot_doc is G_sum minus both shares: 100 - 7 - 30 = 63.
                    total_edf -= total_almstmer_nisba + r_total_price_doc

                    tot_doc += total_edf
                    tot_ameel += r_total_price_doc
                    tot_mostatmer += total_almstmer_nisba
                Next

                ' all_eiada_sar shows the summed remainders, all_doc_sar the summed doctor shares
                ' and all_mostatmer_sar the summed mostatmer shares.
                all_eiada_sar.Text = Format(tot_doc, "n3")
                all_doc_sar.Text = Format(tot_ameel, "n3")
                all_mostatmer_sar.Text = Format(tot_mostatmer, "n3")

                ' The amount stored on total_almadfo.Tag depends on the payment option. It is the
                ' plain G_sum total for ch_private and the G_sum_almadfo total for ch_company. If
                ' neither is checked, the Tag is left unchanged.
                If ch_private.Checked Then
                    total_almadfo.Tag = Format(tot_eiada, "n3")
                ElseIf ch_company.Checked Then
                    total_almadfo.Tag = Format(tot_eiada_almadfo, "n3")
                End If

                total.Text = Format(tot_eiada, "n3")
            End If

        Catch ex As Exception
            ' Errors are reported in a message box. Values already written to cells before the
            ' error remain.
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub


End Class
