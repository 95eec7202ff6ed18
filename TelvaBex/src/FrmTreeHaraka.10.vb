' Prints a final hospital service invoice for the selected account, and opens the receipt or
' payment forms for that account. PrintHospitalFinalKhedma collects filters from a search dialog
' and builds one WHERE fragment. That fragment feeds two queries, and their rows are merged into a
' single table. SetHospitalFinalKhedmaBindings then binds the report cells to that table's column
' names. Every path first calls EnsureStatementScopeForAction and stops when it fails.
' BtnEsal_Click refreshes the grid through BtnSearch_Click after its dialogs close.
Imports System.Data.OleDb
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.UI
Imports PrivaFen
Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs only on hospital layouts and only when an account is set. The finished report goes
    ''' through the shared FrmReport viewer; nothing is shown when neither query returns rows.
    ''' </summary>
    Private Sub PrintHospitalFinalKhedma()
        ' The statement scope must be chosen first.
        If Not EnsureStatementScopeForAction() Then Return
        If Not HospitalColumns Then
            Return
        Else
            ' With no account, the message is shown and the account picker opens, but the print is
            ' not resumed; the user must start it again.
            If OBJ.ToDec(TreeID.Text) = 0 Then
                XtraMessageBox.Show("يجب إختيار اسم الحساب أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                TreeName_ButtonClick(Nothing, Nothing)
                Return
            End If

            ' The dialog starts with this form's account and dates. When _canChooseGeneralAccount
            ' is off, the account fields are locked so the report cannot be run for another
            ' account.
            Using frm As New FrmSearchReport
            frm.TreeID.Text = TreeID.Text
            frm.SelectedTreeParentID = SelectedTreeParentID
            If Not _canChooseGeneralAccount Then
                frm.TreeID.Enabled = False
                frm.TreeName.Enabled = False
                frm.TreeName.ReadOnly = True
            End If
            frm.FromDate.EditValue = FromDate.EditValue
            frm.ToDate.EditValue = ToDate.EditValue
            frm.ShowDialog()

            ' Filtering continues only when the dialog set DoSearch; closing it any other way ends
            ' the print.
            If frm.DoSearch <> False Then
                ' The statement scope must still be valid after returning from the dialog.
                If Not EnsureStatementScopeForAction() Then Return

                ' Restores the account even if the locked dialog somehow changed it.
                If Not _canChooseGeneralAccount Then frm.TreeID.Text = TreeID.Text

                Dim wherTxt As String = ""

                Dim FromFatoraID As Object
                Dim ToFatoraID As Object
                Dim EnterNo As Object

                ' A blank or zero bound counts as "no bound" in the checks below.
                FromFatoraID = OBJ.ToDec(frm.FromFatoraID.Text)
                ToFatoraID = OBJ.ToDec(frm.ToFatoraID.Text)
                EnterNo = OBJ.ToDec(Me.FromEnterNo.Text)

                ' Any invoice bound clears the dialog dates, so the date filter below is skipped.
                ' Example: From=100, To=0 adds only " AND k.FatoraID>=100", with no date range.
                If FromFatoraID <> 0 And ToFatoraID <> 0 Then
                    wherTxt += " AND k.FatoraID>=" & FromFatoraID & " AND k.FatoraID<=" & ToFatoraID
                    frm.FromDate.EditValue = Nothing
                    frm.ToDate.EditValue = Nothing
                ElseIf FromFatoraID <> 0 Then
                    wherTxt += " AND k.FatoraID>=" & FromFatoraID
                    frm.FromDate.EditValue = Nothing
                    frm.ToDate.EditValue = Nothing
                ElseIf ToFatoraID <> 0 Then
                    wherTxt += " AND k.FatoraID<=" & ToFatoraID
                    frm.FromDate.EditValue = Nothing
                    frm.ToDate.EditValue = Nothing
                End If

                ' The date range applies only when both ends are present; a single date is
                ' ignored.
                If frm.FromDate.EditValue <> Nothing AndAlso frm.ToDate.EditValue <> Nothing Then
                    wherTxt += " AND k.SaveDate BETWEEN '" & Format(CDate(frm.FromDate.EditValue), "yyyy-MM-dd") & "' AND '" & Format(CDate(frm.ToDate.EditValue), "yyyy-MM-dd") & "' "
                End If
                ' EnterNo comes from this form's FromEnterNo field, not from the dialog.
                If EnterNo <> 0 Then wherTxt += " AND k.EnterNo =" & EnterNo

                If OBJ.ToDec(frm.TreeID.Text) <> 0 Then
                    wherTxt += " AND s.TreeID=" & OBJ.ToDec(frm.TreeID.Text)
                End If

                ' The scope constraint is appended last, so both queries below inherit it through
                ' wherTxt.
                wherTxt += StatementScopeTreeConstraint("s.TreeID")

                ' Fetch the service lines and the operations separately, then merge them.
                Dim sqlex As String = "SELECT h.FatoraID, h.ItemName, ISNULL(h.KhedmaDate, k.SaveDate) AS KhedmaDate, h.Kmia, " _
                          & "h.Sar AS UnitSar, h.Sum, k.SaveDate, k.UserName, k.EnterNo, k.SickNo, " _
                          & "s.TreeID, s.SickName, s.SickBarcode, s.BirthDate, s.SickComID, " _
                          & "ISNULL(c.ComName, N'') AS ComName, ISNULL(d.DocName, N'') AS DocName " _
                          & "FROM TblFatoraHaraka h " _
                          & "JOIN TblKhedma k ON h.FatoraID=k.FatoraID " _
                          & "JOIN TblSick s ON k.SickNo =s.SickNo " _
                          & "LEFT JOIN TblCompany c ON k.ComNo=c.ComNo " _
                          & "LEFT JOIN TblDoctor d ON h.DocNo =d.DocNo " _
                          & "WHERE k.Del<>1 AND (h.HideRow=0 OR h.HideRow IS NULL) AND h.HospitalInfo=N'fat_khedma' " & wherTxt & " " _
                          & "AND EXISTS(SELECT 1 FROM TblQaid q JOIN TblQaidNo n ON n.QaidID=q.QaidID JOIN TblSheet sh ON sh.SheetID=q.DocumentType WHERE q.Del<>1 AND n.Del<>1 AND q.DocumentWait<>1 AND n.DocumentWait<>1 AND sh.DocumentType=22 AND q.DocumentID=k.FatoraID AND q.DocumentType=h.DocumentType " & StatementMedicalJournalConstraint(OBJ.ToDec(frm.TreeID.Text)) & ") " _
                          & "ORDER BY k.SaveDate, h.IDNumber"
                ' Rows are kept only when they are flagged fat_khedma, are not hidden, and have a
                ' non-deleted, non-waiting journal entry in a sheet whose DocumentType is 22.
                Dim dt As DataTable = OBJ.GetDataTable(sqlex)

                ' Reuses the same filters for the operations table by renaming the invoice column.
                ' For example, " AND k.FatoraID>=100" becomes " AND k.AmalyaNo>=100". The date,
                ' EnterNo and TreeID clauses carry over unchanged because the second query uses
                ' the same k and s aliases.
                Dim wherTxtAlamal As String = wherTxt.Replace("k.FatoraID", "k.AmalyaNo")
                Dim sqlam As String = "SELECT k.AmalyaNo AS FatoraID, i.ItemName, k.SaveDate AS KhedmaDate, " _
                          & "CAST(1 AS decimal(18, 3)) AS Kmia, k.Alqema AS UnitSar, k.Alqema AS Sum, " _
                          & "k.SaveDate, k.UserName, k.EnterNo, k.SickNo, s.TreeID, s.SickName, " _
                          & "s.SickBarcode, s.BirthDate, s.SickComID, " _
                          & "ISNULL(c.ComName, N'') AS ComName, N'' AS DocName " _
                          & "FROM TblAlamalyat k " _
                          & "JOIN TblItem i ON k.ItemID=i.ItemID " _
                          & "JOIN TblSick s ON k.SickNo =s.SickNo " _
                          & "LEFT JOIN TblCompany c ON k.ComNo=c.ComNo " _
                          & "WHERE k.Del<>1 " & wherTxtAlamal & " " _
                          & "AND EXISTS(SELECT 1 FROM TblQaid q JOIN TblQaidNo n ON n.QaidID=q.QaidID JOIN TblSheet sh ON sh.SheetID=q.DocumentType WHERE q.Del<>1 AND n.Del<>1 AND q.DocumentWait<>1 AND n.DocumentWait<>1 AND sh.DocumentType=23 AND q.QaidID=k.QaidID AND q.DocumentID=k.AmalyaNo " & StatementMedicalJournalConstraint(OBJ.ToDec(frm.TreeID.Text)) & ") " _
                          & "ORDER BY k.SaveDate, k.AmalyaNo"
                ' Each operation row is shaped to match the service lines: Kmia is 1, UnitSar and
                ' Sum are both Alqema, and DocName is blank. The journal check here uses sheet
                ' DocumentType 23 and also matches QaidID.
                Dim dtAmalyat As DataTable = OBJ.GetDataTable(sqlam)

                ' If the first query gave no schema, the operations table's structure is copied.
                ' ImportRow then fills columns by name into whichever table is in use.
                If Not IsNothing(dtAmalyat) AndAlso dtAmalyat.Rows.Count > 0 Then
                    If IsNothing(dt) OrElse dt.Columns.Count = 0 Then
                        dt = dtAmalyat.Clone()
                    End If
                    For i = 0 To dtAmalyat.Rows.Count - 1
                        dt.ImportRow(dtAmalyat.Rows(i))
                    Next
                End If

                ' Each query was ordered on its own, so the merged rows are re-sorted. ToTable
                ' fixes that order into a new table that the report reads.
                If Not IsNothing(dt) AndAlso dt.Rows.Count <> 0 Then
                    dt.DefaultView.Sort = "SaveDate ASC, FatoraID ASC"
                    dt = dt.DefaultView.ToTable()

                    Dim Report As New Rpt_final_khedma
                    VelratoReportBranding.ApplyFooter(Report)
                    Report.DataSource = dt
                    SetHospitalFinalKhedmaBindings(Report)
                    Report.Parameters("EnterNo").Value = EnterNo
                    Report.Parameters("nam").Value = TreeName.Text
                    Report.Parameters("FromDate").Value = frm.FromDate.EditValue
                    Report.Parameters("ToDate").Value = frm.ToDate.EditValue
                    ' When a bound was not entered, the report shows the range actually printed.
                    ' Example: rows with FatoraID 100 to 140 and FromFatoraID=0 give a FromFatora
                    ' of 100.
                    If FromFatoraID = 0 Then
                        Report.Parameters("FromFatora").Value = OBJ.ToDec(dt.Compute("MIN(FatoraID)", ""))
                    Else
                        Report.Parameters("FromFatora").Value = FromFatoraID
                    End If
                    If ToFatoraID = 0 Then
                        Report.Parameters("ToFatora").Value = OBJ.ToDec(dt.Compute("MAX(FatoraID)", ""))
                    Else
                        Report.Parameters("ToFatora").Value = ToFatoraID
                    End If
                    ' The dates are empty when invoice bounds were used or when the user left them
                    ' blank, so the rows' first and last SaveDate are shown instead.
                    If frm.FromDate.EditValue = Nothing Then
                        Report.Parameters("FromDate").Value = dt.Compute("MIN(SaveDate)", "")
                    End If

                    If frm.ToDate.EditValue = Nothing Then
                        Report.Parameters("ToDate").Value = dt.Compute("MAX(SaveDate)", "")
                    End If

                    ' The total covers the merged rows from both sources. The word form below gets
                    ' the default currency name with "ال" removed, plus a fixed sub-unit label.
                    Dim txtTotal As Object = OBJ.ToDec(dt.AsEnumerable().Sum(Function(x) Convert.ToDecimal(x("Sum"))), "n3")
                    Report.Parameters("total").Value = txtTotal
                    Report.Parameters("CharTotal").Value = OBJ.NumericStrings(txtTotal, ProgDr("defult_curr").ToString.Replace("ال", ""), "جـزء")
                    Report.Parameters("name1").Value = VelratoBranchInfoProvider.InfoValue(BranchID.Text, "Titel")
                    Report.Parameters("name2").Value = VelratoBranchInfoProvider.InfoValue(BranchID.Text, "SubTitel")
                    Report.Parameters("address").Value = VelratoBranchInfoProvider.InfoValue(BranchID.Text, "Adress")
                    Report.Parameters("UserName").Value = UserCaption
                    ' The logo file is looked up under the rsc folder beside the executable, using
                    ' the branch's ImagePath.
                    Report.PicLogo.ImageUrl = Application.StartupPath & "\rsc\" & VelratoBranchInfoProvider.InfoValue(BranchID.Text, "ImagePath")

                    ' The balance is SUM(ma-da) over this form's account (TreeID, not the
                    ' dialog's), narrowed by EnterNo when one is set. It is not limited by the
                    ' report's dates or invoice bounds.
                    Dim sql2 As String = "SELECT SUM(b.ma-b.da) AS Melsavel FROM TblQaidNo a JOIN TblQaid b ON a.QaidID=b.QaidID WHERE b.TreeID=" & OBJ.ToDec(TreeID.Text) & " AND b.Del<>1 AND a.Del<>1 AND b.DocumentWait<>1 "
                    If EnterNo <> 0 Then
                        sql2 = sql2 & " AND b.EnterNo =" & EnterNo
                    End If
                    sql2 = sql2 & StatementScopeQaidConstraint("b.TreeID", "b.GarmetraAmalID")

                    Dim Melsavel As Object = OBJ.ToDec(OBJ.GetValue(sql2, "Melsavel"), "n3")

                    ' The sign picks the caption and the absolute value is printed. For example,
                    ' -25.5 gives the first caption with "[ 25.500 ]". A zero balance leaves both
                    ' parameters empty.
                    If Melsavel < 0 Then
                        Report.Parameters("LblMelsavel").Value = "يوجد عليكم رصيد بقيمة :"
                        Report.Parameters("melsavel").Value = "[ " & OBJ.ToDec(Math.Abs(Melsavel), "n3") & " ]"
                    ElseIf Melsavel > 0 Then
                        Report.Parameters("LblMelsavel").Value = "يوجد لديكم رصيد بقيمة :"
                        Report.Parameters("melsavel").Value = "[ " & OBJ.ToDec(Math.Abs(Melsavel), "n3") & " ]"
                    Else
                        Report.Parameters("LblMelsavel").Value = ""
                        Report.Parameters("melsavel").Value = ""
                    End If
                    Report.XrKmia.TextFormatString = "{0:0.000}"
                    Report.XrSar.TextFormatString = "{0:n3}"
                    Report.XrSum.TextFormatString = "{0:n3}"
                    Report.XrTotal.TextFormatString = "{0:n3}"
                    ' The print is written to the user history before the viewer opens.
                    SetUserHistory(0, 0, "طباعة فاتورة", "طباعة [ فاتورة خدمة مستشفى نهائيـة ] للحساب: [ " & TreeName.Text.Trim & " ]  عند الساعة: " & Now() & " ")
                    Report.DisplayName = "فاتورة خدمة مستشفى نهائيـة"
                    ' The shared FrmReport fields are filled before the document is assigned and
                    ' the dialog is shown.
                    FrmReport.DocumentTitel = Report.DisplayName
                    FrmReport.DocumentNo = ""
                    FrmReport.HesabNum = TreeID.Text
                    FrmReport.reciver_number = MobileNo.Text
                    Report.CreateDocument()
                    FrmReport.docViewer.DocumentSource = Report
                    FrmReport.docViewer.Refresh()
                    FrmReport.ShowDialog()
                End If
            End If
            End Using

        End If
    End Sub

    ''' <summary>
    ''' Clearing each cell's bindings first keeps repeated prints from stacking duplicates. The
    ''' bound names must match the column aliases used by both queries.
    ''' </summary>
    Private Sub SetHospitalFinalKhedmaBindings(Report As Rpt_final_khedma)
        Report.XrTableCell9.ExpressionBindings.Clear()
        Report.XrTableCell9.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[FatoraID]"))

        Report.XrTableCell3.ExpressionBindings.Clear()
        Report.XrTableCell3.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemName]"))

        Report.XrTableCell4.ExpressionBindings.Clear()
        Report.XrTableCell4.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[KhedmaDate]"))

        Report.XrKmia.ExpressionBindings.Clear()
        Report.XrKmia.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Kmia]"))

        Report.XrSar.ExpressionBindings.Clear()
        Report.XrSar.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[UnitSar]"))

        Report.XrSum.ExpressionBindings.Clear()
        Report.XrSum.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Sum]"))
    End Sub

    ''' <summary>
    ''' Wired to SimpleButton1; offers a choice of receipt or payment for the current account.
    ''' </summary>
    Private Sub BtnEsal_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        ' The statement scope must be chosen before a receipt can be issued.
        If Not EnsureStatementScopeForAction() Then Return

        If OBJ.ToDec(TreeID.Text) = 0 Then Exit Sub
        ' Only leaf accounts are accepted, meaning no TblTree row uses them as TreeParentID; for
        ' any other account the click does nothing.
        If OBJ.CheckRecordExsist("SELECT TreeID FROM TblTree a WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)  AND TreeID=" & OBJ.ToDec(TreeID.Text)) Then
            Dim frm As New FrmMessage
            frm.Text = "الإيصال المـالي"
            frm.lbl_text.Text = "الـرجـاء إخـتـيار نـوع الإيصـال الـمطـلـوب"
            frm.Btn1.Text = "إيصـال قبـض"
            frm.Btn2.Text = "إيـصـال دفـع"
            frm.Btn3.Text = "إلغـاء"
            frm.ShowDialog(Me)
            ' The permission flag is checked only when UserDr is loaded; a zero value stops the
            ' action before any form opens.
            If frm.ResponseButton = "Btn1" Then 'قبض 
                If Not IsNothing(UserDr) Then
                    If UserDr("BarEsalQabd") = 0 Then
                        XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                End If
                Dim frmOpen As New FrmEsal()
                frmOpen.Name = "إيـصـال قـبـض"
                frmOpen.Text = "إيـصـال قـبـض"
                frmOpen.FormType_Number = 8
                frmOpen.MinimizeBox = False
                ' A hospital receipt carries an EnterNo. It takes the filter field first, then
                ' falls back to the focused grid row's EnterNo when that field is zero.
                If HospitalColumns Then
                    frmOpen.IsHospitalEsal = True
                    frmOpen.SelectedEnterNo = OBJ.ToDec(Me.FromEnterNo.Text)
                    If frmOpen.SelectedEnterNo = 0 Then frmOpen.SelectedEnterNo = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colEnterNo))
                End If
                frmOpen.TempCurrID = OBJ.ToDec(CurrID.Text)
                frmOpen.TempCurrName = CurrName.Text
                frmOpen.TempCurrSarf = 0
                frmOpen.TempTreeID = TreeID.Text
                ' The amount starts at zero, so the user enters it in the receipt form.
                frmOpen.TempAlqema = OBJ.ToDec(0, "n3")
                ' For a name such as "1203 - Name", the text after the first "-" goes into the note.
                frmOpen.TempNote = "استلام مبلغ من " & (If(TreeName.Text.Contains("-"), TreeName.Text.Substring(TreeName.Text.IndexOf("-"c) + 1).Trim(), TreeName.Text.Trim()))
                ' The receipt form opens modally, so the refresh below runs only after it closes.
                frmOpen.ShowDialog(Me)
            ElseIf frm.ResponseButton = "Btn2" Then  'دفع
                If Not IsNothing(UserDr) Then
                    If UserDr("BarEsalSarf") = 0 Then
                        XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                End If
                Dim frmOpen As New FrmEsal()
                frmOpen.Name = "إيـصـال دفـع"
                frmOpen.Text = "إيـصـال دفـع"
                frmOpen.FormType_Number = 9
                frmOpen.MinimizeBox = False
                frmOpen.TempCurrID = OBJ.ToDec(CurrID.Text)
                frmOpen.TempCurrName = CurrName.Text
                frmOpen.TempCurrSarf = 0
                frmOpen.TempTreeID = TreeID.Text
                frmOpen.TempAlqema = OBJ.ToDec(0, "n3")
                ' The payment note trims the account name the same way as the receipt note.
                frmOpen.TempNote = "دفـع مبلغ إلى " & (If(TreeName.Text.Contains("-"), TreeName.Text.Substring(TreeName.Text.IndexOf("-"c) + 1).Trim(), TreeName.Text.Trim()))
                frmOpen.ShowDialog(Me)
            End If
            ' The grid is refreshed after either form, and also after cancel. Only the permission
            ' exits skip the refresh.
            BtnSearch_Click(Nothing, Nothing)
        End If
    End Sub

End Class
