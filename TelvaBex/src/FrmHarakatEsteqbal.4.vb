' Builds the hospital movement report, which shows revenue per clinic and per doctor, and manages
' the filters on the reception movement form. The report click first reads the doctors and clinics
' from the current grid and offers them as preselected choices in two checked-search dialogs. It
' then builds one parameterized grouped query, plus a separate query for the paid total. From the
' results it fills and shows an Rpt_hospital_haraka. The remaining handlers reset filters, pick
' the saving user, re-run btn_Search_Click when a combo changes, and drive a live-refresh timer
' that resets the filters to today on every tick.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors

Partial Public Class FrmHarakatEsteqbal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Produces the report only when both dialogs return OK and each returns a non-empty list.
    ''' Cancelling either dialog, or leaving either one with nothing checked, ends the method
    ''' without a report.
    ''' </summary>
    Private Sub btn_hospital_haraka_Click(sender As Object, e As EventArgs) Handles btn_hospital_haraka.Click
        Dim TreeDocList As New ArrayList
        Dim EiadaList As New ArrayList
        ' The grid is read twice so that each copy can be deduplicated on its own key. The DocNo
        ' copy yields one entry per doctor and the EiadaNo copy one per clinic. Rows whose key is
        ' NULL are skipped when the lists are filled.
        Dim dt2_4_Grid = OBJ.GetDtFromGridView(GridView1)
        Dim dt2_4 As DataTable = OBJ.RemoveDuplicateRows(dt2_4_Grid, "DocNo")
        Dim dtEiada_4_Grid = OBJ.GetDtFromGridView(GridView1)
        Dim dtEiada As DataTable = OBJ.RemoveDuplicateRows(dtEiada_4_Grid, "EiadaNo")
        For I As Integer = 0 To dt2_4.Rows.Count - 1
            If Not IsDBNull(dt2_4.Rows(I)("DocNo")) Then
                TreeDocList.Add(OBJ.ToDec((dt2_4.Rows(I)("DocNo")), Nothing))
            End If
        Next
        For I As Integer = 0 To dtEiada.Rows.Count - 1
            If Not IsDBNull(dtEiada.Rows(I)("EiadaNo")) Then
                EiadaList.Add(OBJ.ToDec((dtEiada.Rows(I)("EiadaNo")), Nothing))
            End If
        Next

        ' Conditions
        Dim lstParam As New List(Of SqlParameter)
        ' Every fragment appended to Condition starts with " AND ". This lets the whole string
        ' follow the date condition in the outer WHERE and the Almadfo query.
        Dim Condition As String = ""

        If OBJ.ToDec(SaveUserName.Tag, Nothing) <> 0 Then
            Condition &= " AND a.SaveUser=@SaveUser"
            lstParam.Add(New SqlParameter("@SaveUser", SqlDbType.BigInt) With {.Value = OBJ.ToDec(SaveUserName.Tag, Nothing)})
        End If

        ' SelectedIndex 0 means no filter for both combos. The same SelectedIndex > 0 tests are
        ' repeated below, so that the inner subqueries reference @VisitFatra and @PayMethod only
        ' when those parameters were added here.
        If (CmbAlfatra.SelectedIndex > 0) Then
            Condition &= " AND a.VisitFatra=@VisitFatra"
            lstParam.Add(New SqlParameter("@VisitFatra", SqlDbType.NVarChar) With {.Value = CmbAlfatra.Text.Trim})
        End If

        If (CmbPayMethod.SelectedIndex > 0) Then
            Condition &= " AND a.PayMethod=@PayMethod"
            ' The stored value is the combo index minus one, because index 0 is the "all" entry.
            ' For example, index 2 filters PayMethod = 1.
            lstParam.Add(New SqlParameter("@PayMethod", SqlDbType.Int) With {.Value = CmbPayMethod.SelectedIndex - 1})
        End If

        Dim shiftFilter As Long = 0
        ' When a shift is selected but TblKhedma has no shift column, the method warns and returns
        ' before any dialog is shown. ISNULL maps rows with no shift to 0.
        If VelratoHospitalShiftGuard.TryGetSelectedShiftFilter(CmbShift, shiftFilter) Then
            If Not VelratoHospitalShiftGuard.ShiftColumnExists("TblKhedma") Then
                XtraMessageBox.Show("عمود الوردية غير موجود في قاعدة المستشفى. شغّل ترقية قاعدة البيانات قبل تصفية التقرير حسب الوردية.", "الورديات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            Condition &= " AND ISNULL(a.ShiftID,0)=@ShiftID"
            lstParam.Add(New SqlParameter("@ShiftID", SqlDbType.BigInt) With {.Value = shiftFilter})
        End If

        Dim cond As String = ""
        ' Both boxes checked gives either flag, and a single box gives that type exclusively. With
        ' neither box checked, no type filter is added here.
        If (ch_private.Checked And ch_company.Checked) Then
            cond = " AND (a.ChPrivate=1 OR a.ChCompany=1)"
        ElseIf ch_private.Checked Then
            cond = " AND (a.ChPrivate=1 AND a.ChCompany=0)"
        ElseIf (ch_company.Checked) Then
            cond = " AND (a.ChPrivate=0 AND a.ChCompany=1)"
        End If
        Condition &= cond
        Dim SearchEiadas As New FrmSearchChecked
        ' The dialog returns the checked clinic numbers through Rows, starting from the clinics
        ' already present in the grid.
        SearchEiadas.Query = "SELECT EiadaNo AS no, EiadaName AS name FROM TblEiada"
        SearchEiadas.Rows = EiadaList
        If SearchEiadas.ShowDialog = Windows.Forms.DialogResult.OK Then
            EiadaList = SearchEiadas.Rows
            ' Count is used as a Boolean, so any non-zero count passes.
            If Not IsNothing(EiadaList) AndAlso EiadaList.Count Then
                Condition &= " AND b.EiadaNo IN ("
                For I As Integer = 0 To EiadaList.Count - 1
                    ' Each chosen clinic gets its own parameter, @EiadaNo0, @EiadaNo1 and so on,
                    ' built with the invariant culture. For example, three clinics give "b.EiadaNo
                    ' IN (@EiadaNo0, @EiadaNo1, @EiadaNo2)".
                    Dim eiadaPar As String = "@EiadaNo" & I.ToString(Globalization.CultureInfo.InvariantCulture)
                    If I > 0 Then Condition &= ", "
                    Condition &= eiadaPar
                    lstParam.Add(New SqlParameter(eiadaPar, SqlDbType.BigInt) With {.Value = OBJ.ToDec(EiadaList(I), Nothing)})
                Next
                Condition &= ")"
                'TreeDoc
                Dim SearchTreeDocs As New FrmSearchChecked
                SearchTreeDocs.Query = "SELECT DocNo AS no, DocName AS name FROM TblDoctor WHERE ISNULL(Del,0)<>1 UNION ALL SELECT 0 AS no, N'بدون طبيب' AS name"
                SearchTreeDocs.Rows = TreeDocList
                If SearchTreeDocs.ShowDialog = Windows.Forms.DialogResult.OK Then
                    TreeDocList = SearchTreeDocs.Rows
                    If Not IsNothing(TreeDocList) AndAlso TreeDocList.Count Then
                        Condition &= " AND ISNULL(b.DocNo,0) IN ("
                        For I As Integer = 0 To TreeDocList.Count - 1
                            Dim docPar As String = "@DocNo" & I.ToString(Globalization.CultureInfo.InvariantCulture)
                            If I > 0 Then Condition &= ", "
                            Condition &= docPar
                            lstParam.Add(New SqlParameter(docPar, SqlDbType.BigInt) With {.Value = OBJ.ToDec(TreeDocList(I), Nothing)})
                        Next
                        Condition &= ")"
                        Dim queryTxt As String
                        Dim algsang_condition As String = ""
                        If (CmbAlfatra.SelectedIndex > 0) Then
                            algsang_condition = " AND y.VisitFatra=@VisitFatra"
                        End If
                        Dim payMethod_condition As String = ""
                        If (CmbPayMethod.SelectedIndex > 0) Then
                            payMethod_condition = " AND y.PayMethod=@PayMethod"
                        End If

                        ' Both date conditions share @FromDate and @ToDate, so each parameter is
                        ' added once. SqlDbType.Date drops the time part, and BETWEEN includes
                        ' both end days.
                        Dim condition_gul_date As String = " y.SaveDate BETWEEN @FromDate AND @ToDate "
                        lstParam.Add(New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = CDate(FromDate.EditValue).Date})
                        lstParam.Add(New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = CDate(ToDate.EditValue).Date})
                        Dim condition_hess_date As String = " a.SaveDate BETWEEN @FromDate AND @ToDate "
                        Dim userCond As String = ""
                        If (OBJ.ToDec(SaveUserName.Tag, Nothing) <> 0) Then
                            userCond = " AND y.SaveUser=@SaveUser"
                        End If
                        ' The inner subqueries add the shift test only for a positive shiftFilter,
                        ' and they reuse the @ShiftID parameter added earlier.
                        Dim shiftCond As String = If(shiftFilter > 0, " AND ISNULL(y.ShiftID,0)=@ShiftID", "")

                        Dim join_fatoraHaraka As String = " FROM TblKhedma y JOIN TblFatoraHaraka z ON ( y.FatoraID=z.FatoraID AND z.HospitalInfo=N'fat_khedma')"
                        ' headerFilterAll ties each correlated subquery (alias y/z) to the current
                        ' outer group. It matches the same clinic and the same doctor, with NULL
                        ' counted as 0. It also repeats the date, period, pay-method, user and
                        ' shift filters against the inner rows.
                        Dim headerFilterAll = " WHERE z.EiadaNo =b.EiadaNo AND ISNULL(z.DocNo,0) =ISNULL(b.DocNo,0)" &
                                              " AND ISNULL(y.Del,0)=0 AND " & condition_gul_date &
                                              " " & algsang_condition & " " & payMethod_condition &
                                              userCond & shiftCond &
                                              " AND (z.HospitalInfo=N'fat_khedma' OR y.VisitType=N'كشف')"
                        Dim hide_tableHaraka As String = " AND (z.HideRow=0 OR z.HideRow IS NULL)"
                        Dim naqdy_private As String = " AND y.ChPrivate=1 AND y.ChCompany=0"
                        Dim naqdy_con As String = " AND y.ChPrivate=0 AND y.ChCompany=1"
                        ' An unchecked type is replaced by " AND 1=0". The matching subqueries
                        ' then find no rows, so counts return 0 and sums return NULL for that
                        ' type.
                        If Not ch_private.Checked Then naqdy_private = " AND 1=0"
                        If Not ch_company.Checked Then naqdy_con = " AND 1=0"

                        Dim naqdy_condition = headerFilterAll & naqdy_private & hide_tableHaraka
                        Dim con_condition = headerFilterAll & naqdy_con & hide_tableHaraka
                        ' DocJoin restricts journal lines to the doctor's TreeID (the first match
                        ' in TblDoctor) and to the current clinic. These lines feed DocNaqdyTotal
                        ' and DocComTotal.
                        Dim DocJoin As String = " AND q.TreeID=(SELECT TOP(1) TreeID FROM TblDoctor WHERE DocNo=ISNULL(b.DocNo,0))" &
                                                " AND q.EiadaNo=b.EiadaNo"

                        ' Almadfo sums TotalAlmadfo once per company invoice of this clinic/doctor
                        ' group. DISTINCT on FatoraID keeps an invoice with several lines from
                        ' being counted more than once. NOT EXISTS skips any invoice that has a
                        ' visible line under another clinic or doctor, so such a shared invoice
                        ' adds to no group's Almadfo.
                        Dim Almadfo As String = " (SELECT SUM(inv.PaidTotal) FROM (SELECT DISTINCT" &
                                                " y.FatoraID, y.TotalAlmadfo AS PaidTotal" &
                                                join_fatoraHaraka &
                                                con_condition & " AND NOT EXISTS" &
                                                " (SELECT 1 FROM TblKhedma y2" &
                                                " JOIN TblFatoraHaraka z2 ON (y2.FatoraID=z2.FatoraID AND z2.HospitalInfo=N'fat_khedma')" &
                                                " WHERE z2.FatoraID=y.FatoraID AND ISNULL(y2.Del,0)=0" &
                                                If(shiftFilter > 0, " AND ISNULL(y2.ShiftID,0)=@ShiftID", "") &
                                                " AND (z2.HideRow=0 OR z2.HideRow IS NULL)" &
                                                " AND (z2.EiadaNo<>z.EiadaNo OR ISNULL(z2.DocNo,0)<>ISNULL(z.DocNo,0)))" &
                                                " ) AS inv) AS Almadfo,"

                        ' Produces one row per clinic and doctor pair, grouped on
                        ' ISNULL(b.DocNo,0). Names fall back to "no doctor" and an empty clinic
                        ' name. Each total is a correlated subquery over headerFilterAll.
                        queryTxt = "SELECT b.EiadaNo, ISNULL(b.DocNo,0) AS DocNo," &
                                   " ISNULL((SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=ISNULL(b.DocNo,0)), N'بدون طبيب') AS DocName," &
                                   " ISNULL((SELECT TOP(1) EiadaName FROM TblEiada WHERE EiadaNo=b.EiadaNo), N'') AS EiadaName," &
                                   " (SELECT COUNT(DISTINCT y.SickNo)" & join_fatoraHaraka & naqdy_condition & ") AS SickNaqdyCount," &
                                   " (SELECT COUNT(DISTINCT y.SickNo)" & join_fatoraHaraka & con_condition & ") AS ComSickCount," &
                                   " (SELECT SUM(z.Sum)" & join_fatoraHaraka & naqdy_condition & ") AS NaqdyTotal," &
                                   " (SELECT SUM(z.Sum)" & join_fatoraHaraka & con_condition & ") AS ComTotal," &
                                   Almadfo &
                                   " (SELECT SUM(q.da) FROM TblQaid q WHERE q.QaidID IN (SELECT DISTINCT y.QaidID" & join_fatoraHaraka & naqdy_condition & ")" &
                                   DocJoin & ") AS DocNaqdyTotal," &
                                   " (SELECT SUM(q.da) FROM TblQaid q WHERE q.QaidID IN (SELECT DISTINCT y.QaidID" & join_fatoraHaraka & con_condition & ")" &
                                   DocJoin & ") AS DocComTotal" &
                                   " FROM TblKhedma a JOIN TblFatoraHaraka b ON ( a.FatoraID=b.FatoraID AND b.HospitalInfo=N'fat_khedma' )" &
                                   " WHERE " & condition_hess_date & " " & Condition & " AND a.Del=0 AND (b.HideRow=0 OR b.HideRow IS NULL)" &
                                   " GROUP BY b.EiadaNo, ISNULL(b.DocNo,0) ORDER BY b.EiadaNo "
                        ' strAlmadfo is the report-wide paid total for company invoices under the
                        ' outer filters, with each invoice counted once. Unlike the per-group
                        ' Almadfo column, it also includes invoices shared between groups. This
                        ' value feeds SumErad.
                        Dim strAlmadfo As String = "SELECT SUM(inv.PaidTotal) FROM (SELECT DISTINCT" &
                                                   " a.FatoraID, a.TotalAlmadfo AS PaidTotal" &
                                                   " FROM TblKhedma a JOIN TblFatoraHaraka b ON ( a.FatoraID=b.FatoraID" &
                                                   " AND b.HospitalInfo=N'fat_khedma' AND (b.HideRow=0 OR b.HideRow IS NULL) )" &
                                                   " WHERE " & condition_hess_date & " " & Condition &
                                                   " AND a.Del=0 AND a.ChPrivate=0 AND a.ChCompany=1) AS inv"
                        Dim dt As New DataTable
                        Dim sumAlmadfo As Decimal = 0

                        Try
                            Using da As New SqlDataAdapter(queryTxt, OBJ.SQLconn)
                                ' Count is used as a Boolean here as well.
                                If lstParam.Count Then da.SelectCommand.Parameters.AddRange(lstParam.ToArray())
                                da.Fill(dt)
                            End Using

                            Using da As New SqlDataAdapter(strAlmadfo, OBJ.SQLconn)
                                ' Fresh SqlParameter copies are built because one SqlParameter
                                ' cannot belong to two command parameter collections at the same
                                ' time. The first adapter already holds the originals.
                                If lstParam.Count Then
                                    Dim almadfoParam As New List(Of SqlParameter)
                                    For Each prm As SqlParameter In lstParam
                                        almadfoParam.Add(New SqlParameter(prm.ParameterName, prm.SqlDbType) With {.Value = prm.Value})
                                    Next
                                    da.SelectCommand.Parameters.AddRange(almadfoParam.ToArray())
                                End If
                                Dim dtAlmadfo As New DataTable
                                da.Fill(dtAlmadfo)
                                ' sumAlmadfo stays 0 when the query returns no row or a NULL sum.
                                If dtAlmadfo.Rows.Count AndAlso Not IsDBNull(dtAlmadfo.Rows(0)(0)) Then sumAlmadfo = CDec(OBJ.ToDec(dtAlmadfo.Rows(0)(0), Nothing))
                            End Using
                        Catch ex As Exception
                            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ في استعلام تقرير حركة المستشفى.", ex, "FrmHarakatEsteqbal.btn_hospital_haraka_Click", Me, "خطأ في استعلام تقرير حركة المستشفى:" & vbCrLf & ex.Message, MessageBoxIcon.Error, "")
                            Return
                        End Try
                        If IsNothing(dt) Then XtraMessageBox.Show("تعذر جلب بيانات تقرير حركة المستشفى" & vbNewLine & "لا يمكن طباعة التقرير الآن", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error) : Exit Sub
                        ' The report is bound to a copy of the result made by DefaultView.ToTable
                        ' with the distinct flag set.
                        Dim dtDocNo As DataTable = dt.DefaultView.ToTable("DocNo", True)
                        Dim rpt As New Rpt_hospital_haraka

                        VelratoReportBranding.ApplyFooter(rpt)
                        rpt.DataSource = dtDocNo
                        rpt.XrEiadaNaqdyTotal.TextFormatString = "{0:n3}"
                        rpt.XrEiadaComTotal.TextFormatString = "{0:n3}"
                        rpt.XrSumEiadaNaqdyTotal.TextFormatString = "{0:n3}"
                        rpt.XrSumEiadaComTotal.TextFormatString = "{0:n3}"
                        rpt.XrSumErad.TextFormatString = "{0:n3}"
                        rpt.Parameters("FromDate").Value = FromDate.EditValue
                        rpt.Parameters("ToDate").Value = ToDate.EditValue
                        Dim Condition_title As String = ""
                        If (CmbAlfatra.SelectedIndex > 0) Then
                            Condition_title &= " | الفترة : " & CmbAlfatra.Text
                        End If
                        If (CmbPayMethod.SelectedIndex > 0) Then
                            Condition_title &= " | طريقة الدفع : " & CmbPayMethod.Text
                        End If
                        ' The transaction type appears in the title only when exactly one of the
                        ' two boxes is checked.
                        If Not (ch_private.Checked And ch_company.Checked) Then
                            If ch_private.Checked Then
                                Condition_title &= " | نوع المعاملة : خاص"
                            ElseIf ch_company.Checked Then
                                Condition_title &= " | نوع المعاملة : شركة"
                            End If
                        End If
                        If (FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing) Then
                            Condition_title &= " | من تاريخ: " & CStr(Format$(FromDate.EditValue, "yyyy-MM-dd")) & " إلي تاريخ: " & CStr(Format$(ToDate.EditValue, "yyyy-MM-dd"))
                        End If

                        rpt.Parameters("titel2").Value = Condition_title
                        ' The report header lines are read from TblInfo.
                        rpt.Parameters("name1").Value = OBJ.GetValue("SELECT Titel AS name1 FROM TblInfo", "name1")
                        rpt.Parameters("name2").Value = OBJ.GetValue("SELECT SubTitel AS name2 FROM TblInfo", "name2")
                        rpt.Parameters("address").Value = OBJ.GetValue("SELECT Adress AS address FROM TblInfo", "address")

                        rpt.Parameters("UserName").Value = User

                        Dim sumEiadaNaqdyTotal As Decimal = 0
                        Dim sumDocNaqdyTotal As Decimal = 0
                        Dim sumDocComTotal As Decimal = 0

                        If dt.Rows.Count > 0 Then
                            ' These sums run only when there are rows. The per-row totals that
                            ' came back NULL from the 1=0 subqueries are part of what is summed.
                            sumEiadaNaqdyTotal = CDec(OBJ.ToDec(dt.Compute("SUM(NaqdyTotal)", ""), Nothing))
                            sumDocNaqdyTotal = CDec(OBJ.ToDec(dt.Compute("SUM(DocNaqdyTotal)", ""), Nothing))
                            sumDocComTotal = CDec(OBJ.ToDec(dt.Compute("SUM(DocComTotal)", ""), Nothing))
                        End If

                        ' Revenue is the cash clinic total plus the company paid total, minus the
                        ' doctors' journal shares. For example, (500 + 200) - (150 + 50) = 500.
                        Dim sumErad As Decimal = (sumEiadaNaqdyTotal + sumAlmadfo) - (sumDocNaqdyTotal + sumDocComTotal)
                        rpt.Parameters("SumErad").Value = sumErad

                        ' The logo file name comes from TblInfo.ImagePath and is resolved under
                        ' the rsc folder beside the executable.
                        rpt.PicLogo.ImageUrl = (Application.StartupPath & "\rsc\" & OBJ.GetValue("SELECT ImagePath AS image_path FROM TblInfo", "image_path"))
                        Try
                            rpt.CreateDocument()
                        Catch ex As Exception
                            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ في إعداد تقرير حركة المستشفى للطباعة.", ex, "FrmHarakatEsteqbal.btn_hospital_haraka_Click", Me, "خطأ في إعداد تقرير حركة المستشفى للطباعة:" & vbCrLf & ex.Message, MessageBoxIcon.Error, "")
                            Return
                        End Try
                        ' The document is built before it is assigned, so a layout failure is
                        ' reported above and FrmReport never opens.
                        FrmReport.docViewer.DocumentSource = rpt
                        FrmReport.docViewer.Refresh()
                        FrmReport.ShowDialog()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores every filter to its default: no user, first period and pay-method entries, a
    ''' refilled shift combo, both types checked and today for both dates. It also clears MyDt and
    ''' zeroes the five total boxes. SkipEvent is True throughout the reset and is set False only
    ''' after the dates are assigned.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs)
        SkipEvent = True
        SaveUserName.Tag = 0
        SaveUserName.Text = ""

        CmbAlfatra.SelectedIndex = 0
        CmbPayMethod.SelectedIndex = 0
        VelratoHospitalShiftGuard.FillShiftFilterCombo(CmbShift, "TblKhedma")
        ch_private.Checked = True
        ch_company.Checked = True
        If Not IsNothing(MyDt) Then MyDt.Rows.Clear()

        TxtSumNaqdyPrivate.Text = OBJ.ToDec(0, "n3")
        TxtSumAjelPrivate.Text = OBJ.ToDec(0, "n3")
        TxtSumNaqdyCompany.Text = OBJ.ToDec(0, "n3")
        TxtSumAjelCompany.Text = OBJ.ToDec(0, "n3")
        TxtSumAll.Text = OBJ.ToDec(0, "n3")

        FromDate.EditValue = Now.Date
        ToDate.EditValue = Now.Date
        SkipEvent = False
    End Sub

    Private Sub SaveUserName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SaveUserName.ButtonClick
        ' The combo's delete button is routed to the Delete-key path, which clears the user. It is
        ' marked first so that SaveUserName_Click consumes the mark and does not open the search.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            SaveUserName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        Dim ObjFrmSearch As New FrmSearch
        ' Only reception users are offered, each with its security group name shown in a pinned
        ' column.
        ObjFrmSearch.Query = "SELECT UserNo AS i, UserNo AS no, UserName AS name, (SELECT TOP(1) GroupName FROM TblSecurity WHERE a.GroupNo=GroupNo) As colCol5 FROM TblUser a WHERE IsReception=1"
        ObjFrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "اسم المستخدم"
        ObjFrmSearch.GridView1.Columns.ColumnByName("colCol5").Visible = True
        ObjFrmSearch.GridView1.Columns.ColumnByName("colCol5").Caption = "اسم المجموعة"
        ObjFrmSearch.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        ObjFrmSearch.ShowDialog()
        ' A ReturnedNo of 0 means nothing was picked, so the previous user stays selected.
        If ObjFrmSearch.ReturnedNo <> 0 Then
            SaveUserName.Tag = ObjFrmSearch.ReturnedNo
            SaveUserName.Text = ObjFrmSearch.ReturnedName
        End If
    End Sub
    Private Sub SaveUserName_KeyDown(sender As Object, e As KeyEventArgs) Handles SaveUserName.KeyDown
        ' Enter on an empty box, or Up or Down, opens the user search. Back or Delete clears the
        ' user unless the editor is in Standard text-edit style.
        If (e.KeyCode = Keys.Enter And SaveUserName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            SaveUserName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso SaveUserName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            SaveUserName.Tag = 0
            SaveUserName.Text = ""
        End If
    End Sub
    Private Sub SaveUserName_Click(sender As Object, e As EventArgs) Handles SaveUserName.Click
        If Not VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) AndAlso SaveUserName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then SaveUserName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub CmbAlfatra_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbAlfatra.SelectedIndexChanged
        ' Changing the period re-runs the grid search at once, including when a reset assigns a
        ' new index.
        btn_Search_Click(Nothing, Nothing)
    End Sub

    Private Sub CmbPayMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPayMethod.SelectedIndexChanged
        btn_Search_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Toggles the live timer, using the button colour to show its state. Turning it on runs one
    ''' tick immediately, so the grid refreshes without waiting a full interval.
    ''' </summary>
    Private Sub btn_live_Click(sender As Object, e As EventArgs) Handles btn_live.Click
        If LiveHaraka.Enabled = False Then
            btn_live.Appearance.BackColor = Color.LightSkyBlue
            LiveHaraka.Enabled = True
            LiveHaraka_Tick(Nothing, Nothing)
        Else
            btn_live.Appearance.BackColor = DefaultBackColor
            LiveHaraka.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Each tick forces the filters back to today, both types and no user, then searches. The shift
    ''' combo is left as it is. Exceptions are swallowed so that the timer keeps running.
    ''' </summary>
    Private Sub LiveHaraka_Tick(sender As Object, e As EventArgs) Handles LiveHaraka.Tick
        Try

            SaveUserName.Tag = 0
            SaveUserName.Text = ""

            CmbAlfatra.SelectedIndex = 0
            CmbPayMethod.SelectedIndex = 0
            ch_private.Checked = True
            ch_company.Checked = True
            FromDate.EditValue = Now.Date
            ToDate.EditValue = Now.Date

            btn_Search_Click(Nothing, Nothing)
        Catch ex As Exception

        End Try
    End Sub

End Class
