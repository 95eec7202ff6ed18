' Handles the service-invoice form's search and lookup buttons, the doctor call-out price
' adjustment and the discount totals. Each search routine builds a filtered query, shows a picker
' dialog and writes the chosen number into a key field. It then calls that field's KeyDown handler
' with Nothing, so the record is loaded by the same code as manual entry. Every search routine and
' button handler returns at once while MedicalOrderMode is set. The discount handler serves both
' the total and the discount boxes, and it can run again inside itself when it clears the
' discount.
Imports ZaldaTor
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Base.ViewInfo
Imports Npgsql
Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Applies the doctor's call-out percentage to the price of every grid row when the box is
    ''' checked; when it is unchecked, that percentage is taken back out of each price.
    ''' </summary>
    Private Sub ch_doc_call_CheckedChanged(sender As Object, e As EventArgs) Handles ch_doc_call.CheckedChanged
        ' The percentage is read again for each row. Checking and unchecking are inverse
        ' operations, so a price goes back to its old value apart from rounding to three decimals.
        For RHandle = 0 To GridView1.RowCount - 1
            Dim Enr As Object = OBJ.ToDec(GridView1.GetRowCellDisplayText(RHandle, colEiadaNo))
            Dim ItemName As String = GridView1.GetRowCellDisplayText(RHandle, colItemName)
            Dim ItemSar As Object = OBJ.ToDec(VelratoNumberDisplayHooks.LegacyCellText(GridView1, RHandle, G_ItemSar))
            ' Everything before the first "%" is kept, so a stored "10%" gives "10". If the doctor
            ' has no row, the chained ToString sees whatever GetValue returns.
            Dim Nsba As String = OBJ.GetValue("SELECT CallNisba FROM TblDoctor WHERE DocNo=" & OBJ.ToDec(DocNo.Text) & " ", "CallNisba").ToString.Split("%")(0)
            If ch_doc_call.Checked Then
                ' Worked example: at 10%, a price of 100 becomes 100 + 100 × 0.10 = 110.000.
                ItemSar = Format(ItemSar + (ItemSar * (OBJ.ToDec(Nsba) / 100)), "n3")
            Else
                ' The price is divided rather than reduced by the percentage, so it is a true
                ' inverse: 110 / 1.10 = 100.000, not 99.
                ItemSar = Format(ItemSar / (1 + (OBJ.ToDec(Nsba) / 100)), "n3")
            End If
            GridView1.SetRowCellValue(RHandle, G_ItemSar, ItemSar)
        Next RHandle
    End Sub

    Private Sub OpenFatoraSearch(Optional ByVal SearchText As String = "")
        If MedicalOrderMode Then
            Exit Sub
        End If

        ' Single quotes are doubled after the LIKE escaping so the text can sit inside the N'...'
        ' literals below.
        Dim DialogFilterText As String = VelratoSqlText.EscapeLikeText(SearchText.Trim).Replace("'", "''")
        Dim Filter As String = ""
        If DialogFilterText <> "" Then
            Dim FatoraNoFilter As Object = OBJ.ToDec(DialogFilterText)
            ' Numeric text is matched against invoice, patient and entry numbers, and also as a
            ' mobile substring with spaces removed. For example, "123" matches FatoraID=123 or a
            ' mobile containing "123". Non-numeric text searches patient names only.
            If FatoraNoFilter <> 0 Then
                Filter = " AND (a.FatoraID=" & FatoraNoFilter & " OR a.SickNo=" & FatoraNoFilter & " OR a.EnterNo=" & FatoraNoFilter & " OR s.Mobile LIKE N'%" & DialogFilterText.Replace(" ", "") & "%') "
            Else
                Filter = " AND s.SickName LIKE N'%" & DialogFilterText & "%' "
            End If
        End If

        Dim FrmS As New FrmSearch
        ' There is no Del filter here, so deleted invoices are listed too. The CASE puts a
        ' deleted-document label into the name column to mark them. Results are capped at the 50
        ' newest invoices.
        Dim SQL As String = "SELECT TOP(50) a.FatoraID AS i, a.FatoraID AS no, " &
                            "CONVERT(nvarchar,a.FatoraID) + CASE WHEN ISNULL(a.Del,0)=1 THEN N' — مستند محذوف — ' ELSE N' - ' END + " &
                            "ISNULL(s.SickName,N'') AS name, a.EnterNo AS Col5, a.SaveDate AS Col6 " &
                            "FROM TblKhedma a LEFT JOIN TblSick s ON a.SickNo=s.SickNo " &
                            "WHERE 1=1 " & Filter & " ORDER BY a.FatoraID DESC"
        FrmS.Query = SQL

        FrmS.GridView1.Columns.ColumnByName("colName").Caption = "الفاتورة / الحالة"

        FrmS.Text = "بحث فاتورة خدمة"
        Try
            FrmS.ShowDialog()

            ' A zero or empty ReturnedNo means the dialog closed without a pick. In that case the
            ' record is not reloaded.
            If OBJ.ToDec(FrmS.ReturnedNo) = 0 Then
                Exit Sub
            End If
            FatoraID.Text = OBJ.ToDec(FrmS.ReturnedNo)
        Finally
            FrmS.Dispose()
        End Try
        ' This runs after the dialog is disposed and only when a number was chosen, because the
        ' early Exit Sub skips it.
        FatoraID_KeyDown(Nothing, Nothing)
    End Sub
    Private Sub OpenEnterSearch(Optional ByVal SearchText As String = "")
        If MedicalOrderMode Then
            Exit Sub
        End If

        Dim DialogFilterText As String = VelratoSqlText.EscapeLikeText(SearchText.Trim).Replace("'", "''")
        Dim Filter As String = ""
        If DialogFilterText <> "" Then
            Dim EnterNoNumericFilter As Object = OBJ.ToDec(DialogFilterText)
            If EnterNoNumericFilter <> 0 Then
                ' This search is the same as the invoice search, but against admission entries.
                ' Deleted entries are excluded by a.Del<>1.
                Filter = " AND (a.EnterNo=" & EnterNoNumericFilter & " OR a.SickNo=" & EnterNoNumericFilter & " OR s.Mobile LIKE N'%" & DialogFilterText.Replace(" ", "") & "%') "
            Else
                Filter = " AND s.SickName LIKE N'%" & DialogFilterText & "%' "
            End If
        End If

        Dim FrmS As New FrmSearch
        Dim SQL As String = "SELECT TOP(50) a.EnterNo AS i, a.EnterNo AS no, " &
                            "CONVERT(nvarchar,a.EnterNo) + N' - ' + ISNULL(s.SickName,N'') AS name, a.SickNo AS Col5, a.EnterDate AS Col6 " &
                            "FROM TblEwa a LEFT JOIN TblSick s ON a.SickNo=s.SickNo " &
                            "WHERE a.Del<>1 " & Filter & " ORDER BY a.EnterNo DESC"
        FrmS.Query = SQL

        FrmS.GridView1.Columns.ColumnByName("colName").Caption = "رقم الدخول / الحالة"

        FrmS.Text = "بحث ملف دخول"
        Try
            FrmS.ShowDialog()

            If OBJ.ToDec(FrmS.ReturnedNo) = 0 Then
                Exit Sub
            End If
            EnterNo.Text = OBJ.ToDec(FrmS.ReturnedNo)
        Finally
            FrmS.Dispose()
        End Try
        EnterNo_KeyDown(Nothing, Nothing)
    End Sub
    Private Sub OpenQaidSearch(Optional ByVal SearchText As String = "")
        If MedicalOrderMode Then
            Exit Sub
        End If

        Dim DialogFilterText As String = VelratoSqlText.EscapeLikeText(SearchText.Trim).Replace("'", "''")
        Dim Filter As String = ""
        If DialogFilterText <> "" Then
            Dim QaidFilter As Object = OBJ.ToDec(DialogFilterText)
            If QaidFilter <> 0 Then
                ' Numeric text matches the entry ID, the invoice number or the patient number.
                ' There is no mobile match in this search.
                Filter = " AND (a.QaidID=" & QaidFilter & " OR a.FatoraID=" & QaidFilter & " OR a.SickNo=" & QaidFilter & ") "
            Else
                Filter = " AND s.SickName LIKE N'%" & DialogFilterText & "%' "
            End If
        End If

        Dim FrmS As New FrmSearch
        Dim SQL As String = "SELECT TOP(50) a.QaidID AS i, a.QaidID AS no, " &
                            "CONVERT(nvarchar,a.QaidID) + N' - ' + ISNULL(s.SickName,N'') AS name, a.FatoraID AS Col5, a.SaveDate AS Col6 " &
                            "FROM TblKhedma a LEFT JOIN TblSick s ON a.SickNo=s.SickNo " &
                            "WHERE a.Del<>1 AND ISNULL(a.QaidID,0)<>0 " & Filter & " ORDER BY a.QaidID DESC"
        FrmS.Query = SQL

        FrmS.GridView1.Columns.ColumnByName("colName").Caption = "القيد / الحالة"

        FrmS.Text = "بحث قيد فاتورة خدمة"
        Try
            FrmS.ShowDialog()

            If OBJ.ToDec(FrmS.ReturnedNo) = 0 Then
                Exit Sub
            End If
            ' One QaidID can cover several invoices, so the newest non-deleted one is opened. If
            ' none remains, nothing is loaded.
            Dim FatoraNo As Object = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) FatoraID FROM TblKhedma WHERE QaidID=" & OBJ.ToDec(FrmS.ReturnedNo) & " AND Del=0 ORDER BY FatoraID DESC", "FatoraID"))
            If FatoraNo = 0 Then
                Exit Sub
            End If
            FatoraID.Text = FatoraNo
            FatoraID_KeyDown(Nothing, Nothing)
        Finally
            FrmS.Dispose()
        End Try
    End Sub
    Private Sub OpenSickSearch()
        If MedicalOrderMode Then
            Exit Sub
        End If
        ' The patient name is preferred as the picker's starting text. When the name is blank, the
        ' typed patient number is used instead.
        Dim PickedSickNo As Long = HospitalPatientPickerUi.Pick(Me, If(SickName.Text.Trim <> "", SickName.Text.Trim, SickNo.Text.Trim), True)
        If PickedSickNo <> 0 Then
            SickNo.Text = PickedSickNo
            SickNo_KeyDown(Nothing, Nothing)
        End If
    End Sub

    Private Sub BtnSearchSick_Click(sender As Object, e As EventArgs) Handles BtnSearchSick.Click
        If MedicalOrderMode Then
            Exit Sub
        End If
        OpenSickSearch()
    End Sub

    Private Sub btn_visit_doc_count_Click(sender As Object, e As EventArgs) Handles btn_visit_doc_count.Click
        If MedicalOrderMode Then
            Exit Sub
        End If
        If OBJ.ToDec(DocNo.Text) = 0 Then
            Exit Sub
        End If
        Dim FrmS As New FrmSearchSick
        FrmS.Text &= DocName.Text.Trim
        Dim filter As String = ""
        ' Index 0 adds no period filter. Any other selection restricts the list to that visit
        ' period.
        If VisitFatra.SelectedIndex > 0 Then
            filter = " AND VisitFatra=N'" & VisitFatra.Text.Trim.Replace("'", "''") & "' "
        End If
        ' Lists non-deleted visits for the same clinic, doctor and save date, in IDNumber order.
        ' HajezNo is fixed at 0 so the grid has that column for every row.
        Dim sql = "SELECT HajezNo=0, FatoraID, a.SickNo, (SELECT TOP(1) SickName FROM TblSick WHERE SickNo=a.SickNo) AS SickName, VisitType, VisitDon FROM TblKhedma a WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text) & " AND DocNo=" & OBJ.ToDec(DocNo.Text) & " AND SaveDate='" & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") & "'  " & filter & " AND ISNULL(Del,0)<>1 ORDER BY IDNumber"
        Dim dt As DataTable = OBJ.GetDataTable(sql)
        For i As Integer = 0 To dt.Rows.Count - 1
            ' Rows whose visit type equals this literal have their type replaced by the first
            ' visible fat_khedma item name on that invoice. The grid then shows the actual service
            ' instead.
            If dt.Rows(i)("VisitType") = "فاتورة خدمة" Then
                Dim sql1 = "SELECT TOP(1) ItemName FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(dt.Rows(i)("FatoraID")) & " AND (HideRow=0 OR HideRow IS NULL) AND HospitalInfo=N'fat_khedma'"
                dt.Rows(i)("VisitType") = OBJ.GetValue(sql1, "ItemName")
            End If
        Next
        FrmS.GridControl1.DataSource = dt
        Try
            FrmS.ShowDialog()
            If OBJ.ToDec(FrmS.SickNo) = 0 Then
                Exit Sub
            End If
            ' Picks of this type open the invoice directly. Other picks load the patient instead.
            If FrmS.FatType = "حجز مبدئي" Then
                FatoraID.Text = FrmS.FatNo
                FatoraID_KeyDown(Nothing, Nothing)
            Else
                SickNo.Text = FrmS.SickNo
                SickNo_KeyDown(Nothing, Nothing)
                ' These fields are written after SickNo_KeyDown has run, so the values held in the
                ' Selected fields are the last ones written.
                VisitFatra.Text = SelectedVisitFatra
                EiadaName.Text = SelectedEiadaName
                DocName.Text = SelectedDocName
            End If
        Finally
            FrmS.Dispose()
        End Try
    End Sub

    Private Sub btn_search_Click(sender As Object, e As EventArgs) Handles btn_search.Click
        If MedicalOrderMode Then
            Exit Sub
        End If
        Dim FrmS As New FrmSearchFatKhedma
        FrmS.SickNo = OBJ.ToDec(SickNo.Text)
        FrmS.EnterNo = OBJ.ToDec(EnterNo.Text)
        FrmS.SearchType = "All_Fat"
        FrmS.ShowDialog()
        ' Unlike the dialogs above, this one is not wrapped in Try/Finally.
        If OBJ.ToDec(FrmS.FatNo) <> 0 Then
            FatoraID.Text = FrmS.FatNo
            FatoraID_KeyDown(Nothing, Nothing)
        End If
        FrmS.Dispose()
    End Sub
    Private Sub btn_tmp_fat_Click(sender As Object, e As EventArgs) Handles btn_tmp_fat.Click
        If MedicalOrderMode Then
            Exit Sub
        End If
        Dim FrmS As New FrmSearchFatKhedma
        FrmS.SickNo = OBJ.ToDec(SickNo.Text)
        FrmS.SearchType = "Tmp_Fat"
        FrmS.ShowDialog()
        FrmS.Dispose()
        ' The balance is refreshed after the dialog closes, because temporary invoices handled
        ' there can change what the patient owes.
        RefreshPatientAccountBalance()
    End Sub
    Private Sub btn_esal_qabd_Click(sender As Object, e As EventArgs) Handles btn_esal_qabd.Click
        If MedicalOrderMode Then
            Exit Sub
        End If
        If MedicalFinancialVisibility.IsDoctorUser() Then
            Exit Sub
        End If
        ' The permission flag is only checked when a user row is loaded. A zero flag blocks the
        ' receipt.
        If Not IsNothing(UserDr) Then
            If UserDr("BarEsalQabd") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If
        If OBJ.ToDec(SickNo.Text) = 0 Then
            XtraMessageBox.Show("الرجــاء إخـتـيـار حـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text)) = True Then
            ' For the outside-clinic account, add_tree_num runs first, before TreeID.Text is read
            ' into TempTreeID.
            If TreeID.Text = TreeDr("TreeID_HospitalOutsideEiada") Then
                add_tree_num()
            End If
            Dim Frm As New FrmEsal
            Frm.Name = "إيـصـال قـبـض"
            Frm.Text = "إيـصـال قـبـض"
            Frm.FormType_Number = 8
            Frm.MinimizeBox = False
            Frm.IsHospitalEsal = True
            Frm.SelectedEnterNo = OBJ.ToDec(EnterNo.Text)
            Frm.TempTreeID = OBJ.ToDec(TreeID.Text)
            Frm.ShowDialog(Me)
            Frm.Dispose()
            ' The balance is refreshed after the receipt dialog closes, because a saved receipt
            ' changes it.
            RefreshPatientAccountBalance()
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
    Private Sub total_TextChanged(sender As Object, e As EventArgs) Handles total.TextChanged, alkhasm.TextChanged
        Dim x As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)

        If OBJ.ToDec(alkhasm.Text) <> 0 Then
            ' The net amount is the total minus the discount. For example, a total of 200 with a
            ' discount of 20 gives 180.000.
            alsafy.Text = OBJ.ToDec(total.Text - OBJ.ToDec(alkhasm.Text), "n3")
        Else
            alsafy.Text = total.Text
        End If

        ' Only pay methods 0 and 2 carry a paid amount. That amount is taken from
        ' total_almadfo.Tag, less the discount. Any other method shows 0.000.
        If CurrentPayMethodValue() = 0 OrElse CurrentPayMethodValue() = 2 Then
            If OBJ.ToDec(total_almadfo.Tag) <> 0 Then
                If OBJ.ToDec(alkhasm.Text) <> 0 Then
                    total_almadfo.Text = OBJ.ToDec(total_almadfo.Tag - OBJ.ToDec(alkhasm.Text), "n3")
                Else
                    total_almadfo.Text = total_almadfo.Tag
                End If
            Else
                total_almadfo.Text = OBJ.ToDec(total_almadfo.Tag, "n3")
            End If
        Else
            total_almadfo.Text = OBJ.ToDec(0, "n3")
        End If

        If OBJ.ToDec(total_almadfo.Text) = 0 Then
            total_almadfo.Text = OBJ.ToDec(0, "n3")
        End If
        If Skip_Event = False Then
            ' A change to the total clears any existing discount unless Skip_Event is set. Setting
            ' alkhasm.Text raises this same handler again, which recomputes the figures with a
            ' zero discount.
            If x.Name = total.Name Then
                If OBJ.ToDec(alkhasm.Text) <> 0 Then
                    alkhasm.Text = OBJ.ToDec(0, "n3")
                End If
            End If
        End If

        If OBJ.ToDec(alkhasm.Text) = 0 Then
            alkhasm.Text = OBJ.ToDec(0, "n3")
            alkhasm_nisba.Text = "0 %"
        Else
            If OBJ.ToDec(total.Text) <> 0 Then
                ' The discount percentage is the discount divided by the total. For example, 20 /
                ' 200 × 100 gives 10.000. A zero total is tested first to avoid dividing by zero.
                alkhasm_nisba.Text = Format(OBJ.ToDec(alkhasm.Text) / OBJ.ToDec(total.Text) * 100, "n3")
            Else
                alkhasm_nisba.Text = "0 %"
            End If
        End If
    End Sub
End Class
