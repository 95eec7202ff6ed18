' Builds and previews a final sales invoice for the selected account, using the statement screen's
' filters. The click handler first confirms the statement scope and refreshes the search, then
' sends hospital layouts to a separate printer. Otherwise it builds two parallel SQL filter
' strings, one aliased z for correlated subqueries and one aliased a for the outer query, and runs
' a grouped query that returns one row per account and item. Branch header data, the user's
' signature image, the closing balance and the filter ranges are written into RptFatora parameters
' before the document is created and shown modally in FrmReport.
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Office.Utils
Imports DevExpress.XtraSpreadsheet
Imports Bunifu.Framework.UI
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.UI
Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Async Sub so the awaited search does not block the UI thread; apart from the missing-account
    ''' warning, every early exit is silent, so a result that is not current after searching simply
    ''' prints nothing.
    ''' </summary>
    Private Async Sub BtnFinalPrint_Click(sender As Object, e As EventArgs) Handles BtnFinalPrint.Click

        If EnsureStatementScopeForAction() Then
            ' Hospital layouts reuse the existing search result while it is still current and
            ' search only when it is not; the result is checked again afterwards, so a failed or
            ' stale search prints nothing.
            If HospitalColumns Then
                If Not StatementResultIsCurrent() Then
                    Await PerformSearchAsync()
                End If
                If StatementResultIsCurrent() Then PrintHospitalFinalKhedma()
                Exit Sub
            End If

            ' A zero or unparsable account id stops with a warning and opens the account picker,
            ' so the user can pick an account and click again.
            If OBJ.ToDec(TreeID.Text) = 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("يجب إختيار اسم الحساب أولاً", "خـطـأ", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                TreeName_ButtonClick(Nothing, Nothing)
                Exit Sub
            End If

            ' Unlike the hospital path, this path always reruns the search, and the invoice is
            ' built only if the result is current afterwards.
            Await PerformSearchAsync()
            If StatementResultIsCurrent() Then
                Dim rpt As New RptFatora
                Dim WhereStm_1 As String = ""
                Dim WhereStm_2 As String = ""

                ' ViewTree column holding the ancestor at the chosen level; for example level 2
                ' gives "TreeID_2", while level 0 falls back to the plain TreeID column.
                Dim DimensionCondition = "TreeID_" & OBJ.ToDec(TreeParentLevel.Text)

                If OBJ.ToDec(TreeParentLevel.Text) = 0 Then
                    DimensionCondition = "TreeID"
                End If

                ' The account counts as a leaf when no TblTree row names it as a parent; a leaf is
                ' filtered by its own id, and a parent by every account whose ancestor column at
                ' that level equals it.
                Dim CheckTree = "SELECT TreeID FROM TblTree a WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)  AND TreeID=" & OBJ.ToDec(TreeID.Text)
                If OBJ.CheckRecordExsist(CheckTree) = True Then
                    WhereStm_1 &= " AND Z.TreeID=" & OBJ.ToDec(TreeID.Text)
                    WhereStm_2 &= " AND a.TreeID=" & OBJ.ToDec(TreeID.Text)
                Else
                    WhereStm_1 &= " AND z.TreeID IN (SELECT TreeID FROM ViewTree WHERE " & DimensionCondition & "=" & OBJ.ToDec(TreeID.Text) & ") "
                    WhereStm_2 &= " AND a.TreeID IN (SELECT TreeID FROM ViewTree WHERE " & DimensionCondition & "=" & OBJ.ToDec(TreeID.Text) & ") "
                End If

                ' Each filter is appended to both strings with the matching alias, so WhereStm_1
                ' and WhereStm_2 must stay in step or the per-item subqueries and the outer rows
                ' would cover different documents.
                If OBJ.ToDec(TreeCostID.Text) <> 0 Then WhereStm_1 &= " AND Z.TreeCostID=" & OBJ.ToDec(TreeCostID.Text) : WhereStm_2 &= " AND a.TreeCostID=" & OBJ.ToDec(TreeCostID.Text)
                WhereStm_1 &= SilaDimensionTags.ProjectCondition("z.ProjectID", ProjectID.Text)
                WhereStm_1 &= VelratoBranchScope.SelectedDocumentCondition("z.BranchID", BranchID.Text)
                WhereStm_2 &= SilaDimensionTags.ProjectCondition("a.ProjectID", ProjectID.Text)
                WhereStm_2 &= VelratoBranchScope.SelectedDocumentCondition("a.BranchID", BranchID.Text)
                ' Only lines whose document has a TblQaidNo header with the same id and type are
                ' counted, further narrowed by the condition StatementNativeCondition builds for
                ' these aliases.
                WhereStm_1 &= " AND EXISTS(SELECT 1 FROM TblQaidNo scopeHeader WHERE scopeHeader.DocumentID=z.FatoraID AND scopeHeader.DocumentType=z.DocumentType " & StatementNativeCondition("scopeHeader", "z", "FatoraID") & ")"
                WhereStm_2 &= " AND EXISTS(SELECT 1 FROM TblQaidNo scopeHeader WHERE scopeHeader.DocumentID=a.FatoraID AND scopeHeader.DocumentType=a.DocumentType " & StatementNativeCondition("scopeHeader", "a", "FatoraID") & ")"

                ' The upper bound comes from StatementEndDateText rather than directly from
                ' ToDate.
                If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
                    WhereStm_1 &= " AND DocumentDate BETWEEN'" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & StatementEndDateText() & "' "
                    WhereStm_2 &= " AND DocumentDate BETWEEN'" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & StatementEndDateText() & "' "
                End If

                ' When both entry numbers are set, the range is added here, and the From branch
                ' below then repeats the lower bound and skips the upper one; for 10 and 20 the
                ' SQL holds QaidID >= 10 twice and QaidID <= 20 once.
                If OBJ.ToDec(FromQaidID.Text) <> 0 And OBJ.ToDec(ToQaidID.Text) <> 0 Then
                    WhereStm_1 &= " AND z.QaidID >=" & OBJ.ToDec(FromQaidID.Text) & " AND z.QaidID <=" & OBJ.ToDec(ToQaidID.Text) & " "
                    WhereStm_2 &= " AND a.QaidID >=" & OBJ.ToDec(FromQaidID.Text) & " AND a.QaidID <=" & OBJ.ToDec(ToQaidID.Text) & " "
                End If

                ' Clearing the date editors does not remove the date condition already appended;
                ' it stops the date range from being printed in TreeInfo later and leaves the
                ' editors empty on the form.
                If OBJ.ToDec(FromQaidID.Text) <> 0 Then
                    FromDate.EditValue = Nothing
                    ToDate.EditValue = Nothing
                    WhereStm_1 &= " AND z.QaidID >=" & OBJ.ToDec(FromQaidID.Text)
                    WhereStm_2 &= " AND a.QaidID >=" & OBJ.ToDec(FromQaidID.Text)
                ElseIf OBJ.ToDec(ToQaidID.Text) <> 0 Then
                    FromDate.EditValue = Nothing
                    ToDate.EditValue = Nothing
                    WhereStm_1 &= " AND z.QaidID <=" & OBJ.ToDec(ToQaidID.Text) & " "
                    WhereStm_2 &= " AND a.QaidID <=" & OBJ.ToDec(ToQaidID.Text) & " "
                End If

                ' Hesab_1 carries the work-order name into TreeInfo only when a work order is
                ' filtered.
                Dim Hesab_1 As String = ""
                If OBJ.ToDec(GarmetraAmalID.Text) <> 0 Then
                    WhereStm_1 &= " AND Z.GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text)
                    WhereStm_2 &= " AND a.GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text)
                    Hesab_1 = vbCrLf & vbCrLf & "اسم أمر العمل : " & GarmetraAmalName.Text
                End If

                WhereStm_1 &= StatementScopeQaidConstraint("z.TreeID", "z.GarmetraAmalID")
                WhereStm_2 &= StatementScopeQaidConstraint("a.TreeID", "a.GarmetraAmalID")


                Dim CurrInfo As String = ""
                If OBJ.ToDec(CurrID.Text) <> 0 Then
                    WhereStm_1 &= " AND Z.CurrID=" & OBJ.ToDec(CurrID.Text)
                    WhereStm_2 &= " AND a.CurrID=" & OBJ.ToDec(CurrID.Text)
                    CurrInfo = "  -  " & CurrName.Text
                End If

                ' The report's currency unit is the text before the first hyphen of the currency
                ' name, so "USD - Dollar" gives "USD"; with no currency filter, SysCurrName is
                ' used instead.
                Dim CurrUnit = CurrName.Text.Split("-")(0).Trim
                If OBJ.ToDec(CurrID.Text) = 0 Then
                    CurrUnit = SysCurrName
                End If


                ' In car mode the unit column's caption is replaced and its cell is rebound to the
                ' item's CarIDNo, which the outer query selects and groups by.
                If ProgDr("SystemEdit_Car") = 1 Then
                    Dim XrUnityCaption = rpt.XrTableCellUnity
                    XrUnityCaption.Text = "رقم الهيكل"
                    Dim XrUnity As XRTableCell = rpt.FindControl("XrUnity", True)
                    XrUnity.ExpressionBindings.Clear()
                    Dim XrUnityBindingCar As ExpressionBinding = New ExpressionBinding("BeforePrint", "Text", "[CarIDNo]")
                    XrUnity.ExpressionBindings.Add(XrUnityBindingCar)
                End If

                ' Subquery source: line items y joined to headers z on both id and document type,
                ' so the z filters in WhereStm_1 apply here.
                Dim FromStm_1 As String = " From TblFatoraHaraka y JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType ) "
                ' WhereStmItem ties each subquery to the outer row's item through b.ItemID, giving
                ' per-item totals; WhereStmItem_0 has no such link, so its totals span every item
                ' in scope.
                Dim WhereStmItem As String = "WHERE y.ItemID=b.ItemID AND z.Del<>1 "
                Dim WhereStmItem_0 As String = "WHERE  z.Del<>1 "
                ' Sheets are grouped by their TblSheet DocumentType: 1 for one set of totals, 3
                ' for the other, and both together for the net quantity.
                Dim DocumentTypKmia = "AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=1)) "
                Dim DocumentTypFatora = "AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=3)) "
                Dim DocumentTypAll = "AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=1) OR z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=3)) "

                ' The per-item net quantity is SUM(KmiaPay) minus SUM(KmiaShra) over both sheet
                ' groups, while each value total is SUM(Sar*FatoraKmia) for one group; the two
                ' Curr sums repeat those value totals over all items, and waiting documents are
                ' excluded everywhere.
                Dim TotalCurrFatora = "(SELECT ISNULL(CONVERT(DECIMAL, SUM(KmiaPay)-SUM(KmiaShra)),0) " & FromStm_1 & WhereStmItem & DocumentTypAll & "AND z.DocumentWait<>1 " & WhereStm_1 & " )"
                Dim TotalKmia = "(SELECT ISNULL(CONVERT(DECIMAL, SUM(Sar*FatoraKmia)),0) " & FromStm_1 & WhereStmItem & DocumentTypKmia & "AND z.DocumentWait<>1 " & WhereStm_1 & " )"
                Dim TotalFatora = "(SELECT ISNULL(CONVERT(DECIMAL, SUM(Sar*FatoraKmia)),0) " & FromStm_1 & WhereStmItem & DocumentTypFatora & "AND z.DocumentWait<>1 " & WhereStm_1 & " )"

                Dim CurrKmia = "(SELECT ISNULL(CONVERT(DECIMAL, SUM(Sar*FatoraKmia)),0) " & FromStm_1 & WhereStmItem_0 & DocumentTypKmia & "AND z.DocumentWait<>1 " & WhereStm_1 & " )"
                Dim CurrFatora = "(SELECT ISNULL(CONVERT(DECIMAL, SUM(Sar*FatoraKmia)),0) " & FromStm_1 & WhereStmItem_0 & DocumentTypFatora & "AND z.DocumentWait<>1 " & WhereStm_1 & " )"

                ' Sum is the type-1 total minus the type-3 total, and CurrSar divides it by the
                ' net quantity, with a zero quantity replaced by 1. For totals of 500 and 100 and
                ' a quantity of 8, Sum is 400 and CurrSar is 50; with a quantity of 0, CurrSar is
                ' 400. CurrFatoraTotal is the same difference over all items, so every row carries
                ' the same value.
                Dim Field = ",FORMAT(" & TotalCurrFatora & ", '0.000') AS FatoraKmia," &
                            "FORMAT((  ( " & TotalKmia & "  -  " & TotalFatora & " )    /  CASE   WHEN  " & TotalCurrFatora & "=0  THEN 1 ELSE  " & TotalCurrFatora & "  END  ), 'n3') AS CurrSar," &
                            "FORMAT(( " & TotalKmia & "  -  " & TotalFatora & " ), 'n3') AS Sum," &
                            "FORMAT(( " & CurrKmia & "  -  " & CurrFatora & " ), 'n3') AS CurrFatoraTotal"

                ' Outer rows come only from type-1 sheet documents that are not deleted or
                ' waiting, grouped into one row per account and item, so an item that appears only
                ' in type-3 documents gets no row. The inner join to TblUnity drops lines without
                ' a matching unit, and UnitName is the item's default unit.
                Dim SqlLast As String = "SELECT TreeID, b.ItemID, c.ItemName, c.CarIDNo, (SELECT UnitName FROM TblUnity WHERE ItemID=b.ItemID AND UnitDefult=1) AS UnitName " & Field &
                                        " ,(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName " &
                                        " FROM TblFatora a JOIN TblFatoraHaraka b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType ) JOIN TblItem c ON b.ItemID=c.ItemID JOIN TblUnity d ON b.UnitID=d.UnitID " &
                                        "  WHERE a.Del<>1 AND a.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=1)  " &
                                        "AND a.DocumentWait<>1 " & WhereStm_2 &
                                        " GROUP BY TreeID, b.ItemID, c.ItemName, c.CarIDNo"

                ' A null or empty result leaves the handler without a report or a message.
                Dim DT As DataTable = OBJ.GetDataTable(SqlLast)
                If IsNothing(DT) = False Then
                    If DT.Rows.Count <> 0 Then
                        rpt.DataSource = DT
                        Dim BranchTitel As String = ""
                        Dim BranchSubTitel As String = ""
                        Dim BranchAdress As String = ""
                        Dim ReportTitel_2 As String = ""
                        Dim BranchTitel_2 As String = ""
                        Dim BranchSubTitel_2 As String = ""
                        Dim BranchAdress_2 As String = ""
                        Dim BranchLogoSetting As String = ""

                        ' The local variable names are shifted by one, but each parameter below
                        ' still receives the column of its own name: Titel_2, SubTitel_2, Adress_2
                        ' and Note land in FatoraTitel_2, FatoraSubTitel_2, Adress_2 and Note.
                        Dim dtBranch As DataTable = VelratoBranchInfoProvider.ReadInfo(BranchID.Text)
                        If IsNothing(dtBranch) = False Then
                            If dtBranch.Rows.Count > 0 Then
                                BranchTitel = dtBranch.Rows(0)("Titel").ToString
                                BranchSubTitel = dtBranch.Rows(0)("SubTitel").ToString
                                BranchAdress = dtBranch.Rows(0)("Adress").ToString
                                ReportTitel_2 = dtBranch.Rows(0)("Titel_2").ToString
                                BranchTitel_2 = dtBranch.Rows(0)("SubTitel_2").ToString
                                BranchSubTitel_2 = dtBranch.Rows(0)("Adress_2").ToString
                                BranchAdress_2 = dtBranch.Rows(0)("Note").ToString
                                BranchLogoSetting = OBJ.ToDec(dtBranch.Rows(0)("LogoSetting"))
                            End If
                        End If
                        ApplyTreeHarakaReportLogo(rpt, CInt(BranchLogoSetting), dtBranch)


                        rpt.Parameters("FatoraTitel").Value = BranchTitel
                        rpt.Parameters("FatoraSubTitel").Value = BranchSubTitel
                        rpt.Parameters("Adress").Value = BranchAdress
                        rpt.Parameters("FatoraTitel_2").Value = ReportTitel_2
                        rpt.Parameters("FatoraSubTitel_2").Value = BranchTitel_2
                        rpt.Parameters("Adress_2").Value = BranchSubTitel_2
                        rpt.Parameters("Note").Value = BranchAdress_2

                        ' The signature image path is relative to the application's rsc folder;
                        ' when the user has a stored path, the signature label is hidden.
                        Dim UserSingPath As String = OBJ.GetValue("SELECT UserSingPath FROM TblUser WHERE UserNo=" & User, "UserSingPath")
                        rpt.UserSingImage.ImageUrl = System.Windows.Forms.Application.StartupPath & "\rsc\" & UserSingPath
                        If UserSingPath <> "" Then rpt.XrLabelUserSing.Visible = False

                        rpt.Parameters("ReportTitel").Value = "فـاتـورة مـبيعـات نهائيـة" & CurrInfo
                        rpt.Parameters("UserName").Value = UserCaption
                        rpt.Parameters("TreeName").Value = TreeName.Text
                        rpt.Parameters("FatoraNote").Value = ""
                        ' The total pieces value sums the FatoraKmia strings of all rows, each
                        ' produced by FORMAT with three decimals.
                        rpt.Parameters("FatoraPCs").Value = OBJ.ToDec(DT.AsEnumerable().Sum(Function(x) Convert.ToDecimal(x("FatoraKmia"))), "0.000")
                        ' The amount text uses row 0 only, which is enough because CurrFatoraTotal
                        ' is identical on every row.
                        rpt.Parameters("CharTotal").Value = OBJ.NumericStrings(OBJ.ToDec(DT.Rows(0)("CurrFatoraTotal")), CurrUnit, "جزء")

                        ' The account's closing balance from the statement is written into
                        ' TreeMelsavel with three decimals and then read back for the sign test.
                        TreeMelsavel.Text = OBJ.ToDec(StatementFinalBalance(0), "n3")

                        rpt.Parameters("TreeInfo").Value = vbCrLf & "عملـة الفاتورة : " & CurrUnit & Hesab_1 & If(StatementBranchDescription() <> "", vbCrLf & StatementBranchDescription(), "")
                        Dim BalancePrefix = If(StatementBranchDescription() <> "", StatementBranchDescription() & " — ", "")
                        ' Zero and positive balances get the red message and negatives the green
                        ' one; when a branch description exists, it prefixes either message with
                        ' an em dash.
                        If OBJ.ToDec(TreeMelsavel.Text) >= 0 Then
                            rpt.Parameters("LblTreeMelsavel").Value = BalancePrefix & "الرصيد عليكـم عند طباعة الفاتورة : [ " & TreeMelsavel.Text & " ] " & CurrUnit
                            rpt.XrLblTreeMelsavel.ForeColor = System.Drawing.Color.Red
                        ElseIf OBJ.ToDec(TreeMelsavel.Text) < 0 Then
                            rpt.Parameters("LblTreeMelsavel").Value = BalancePrefix & "الرصيد لـكـم عند طباعة الفاتورة : [ " & TreeMelsavel.Text & " ] " & CurrUnit
                            rpt.XrLblTreeMelsavel.ForeColor = System.Drawing.Color.Green
                        End If

                        ' The date line appears only if both date editors still hold values, which
                        ' is not the case when an entry-number bound cleared them earlier.
                        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then rpt.Parameters("TreeInfo").Value &= vbCrLf & vbCrLf & "من تاريخ: " & FromDate.EditValue & " إلى تاريخ: " & ToDate.EditValue & ""
                        If OBJ.ToDec(FromQaidID.Text) <> 0 And OBJ.ToDec(ToQaidID.Text) <> 0 Then rpt.Parameters("TreeInfo").Value &= vbCrLf & vbCrLf & "من رقم قيد: " & FromQaidID.Text & " إلى رقم قيد: " & ToQaidID.Text & ""

                        ' Invoice-only fields (number, discount, net and note) are hidden, and the
                        ' regular title is swapped for the final-invoice title.
                        rpt.XrLabelNo.Visible = False
                        rpt.XrLabelAlkhasm.Visible = False
                        rpt.XrAlkhasm.Visible = False
                        rpt.XrLabelAlsafy.Visible = False
                        rpt.XrFatoraAlsafy.Visible = False
                        rpt.XrNote.Visible = False
                        rpt.XrLabelTitel.Visible = False
                        rpt.XrLabelTitelFinalFatora.Visible = True

                        ' Logs the print to the user history with the account name and the current
                        ' time.
                        SetUserHistory(0, 0, "طباعة فاتورة  ", "طباعة [ فاتورة مبيعات نهائيـة ] رقم: [ " & TreeName.Text.Trim & " ]  عند الساعة: " & Now & " ")

                        ' DisplayName reuses the title parameter, including any currency suffix
                        ' from CurrInfo.
                        rpt.DisplayName = rpt.Parameters("ReportTitel").Value

                        ' FrmReport is configured through its members before showing: the title,
                        ' an empty document number, the account id and the mobile number.
                        FrmReport.DocumentTitel = rpt.Parameters("ReportTitel").Value
                        FrmReport.DocumentNo = ""
                        FrmReport.HesabNum = TreeID.Text
                        FrmReport.reciver_number = MobileNo.Text
                        ' The document is created before it is handed to the viewer, and
                        ' ShowDialog keeps the handler waiting until the preview closes.
                        rpt.CreateDocument()
                        FrmReport.docViewer.DocumentSource = rpt
                        FrmReport.docViewer.Refresh()
                        FrmReport.ShowDialog()
                    End If
                End If
            End If
        End If
    End Sub

End Class
