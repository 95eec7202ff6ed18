' Shows accounting movement rows and lets the user open, print or filter them. A double-click on a
' grid row checks the user's rights for that row's document type and sheet, then opens the editor
' form that matches the type. The group print builds two SQL condition strings from the filter
' controls: one for the movement rows and one for an opening balance subquery. It then loads
' per-account totals into a report and shows it in a modal viewer. The cost-centre and currency
' pickers fill an ID/name control pair through search dialogs, and keys and the delete button lead
' into the same handlers.
Imports DevExpress.XtraEditors

Partial Public Class FrmQaidHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            ' All three values are read from the grid's display text and turned into numbers with
            ' OBJ.ToDec. The DocumentType column holds the sheet ID, which is passed on as
            ' DocumentType_Sheet.
            Dim FormType_Number = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colFormType_Number))
            Dim DocumentType_Sheet = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colDocumentType))
            Dim TheNewID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colDocumentID))
            ' Rows with no document ID, such as empty or summary rows, do nothing.
            If TheNewID = 0 Then Exit Sub
            ' Chk starts at 1. When UserDr is Nothing, no right is checked and the document opens.
            ' A type with no branch below keeps 1 and still goes through the sheet-group query.
            Dim Chk As Integer = 1
            If IsNothing(UserDr) = False Then
                If FormType_Number = 1 Then
                    Chk = UserDr("BarFatoraPay")
                ElseIf FormType_Number = 2 Then
                    Chk = UserDr("BarFatoraShra")
                ElseIf FormType_Number = 3 Then
                    Chk = UserDr("BarFatoraReturnPay")
                ElseIf FormType_Number = 4 Then
                    Chk = UserDr("BarFatoraReturnShra")
                ElseIf FormType_Number = 5 Then
                    Chk = UserDr("BarFatoraTempPay")
                ElseIf FormType_Number = 6 Then
                    Chk = UserDr("BarFatoraFirst")
                ElseIf FormType_Number = 7 Then
                    Chk = UserDr("BarItemJard")
                ElseIf FormType_Number = 24 Then
                    Chk = UserDr("BarItemJardMemo")
                ElseIf FormType_Number = 8 Then
                    Chk = UserDr("BarEsalQabd")
                ElseIf FormType_Number = 9 Then
                    Chk = UserDr("BarEsalSarf")
                ElseIf FormType_Number = 10 Then
                    Chk = UserDr("BarFatoraStore")
                ElseIf FormType_Number = 11 Then
                    Chk = UserDr("BarQaidMaly")
                ElseIf FormType_Number = 12 Then
                    Chk = UserDr("BarEsalTahweel")
                ElseIf FormType_Number = 13 Then
                    Chk = UserDr("BarFatoraTempShra")
                ElseIf FormType_Number = 14 Then
                    Chk = UserDr("BarFatoraEntaj")
                ElseIf FormType_Number = 15 Then
                    Chk = UserDr("BarFatoraSarf")
                ElseIf FormType_Number = 16 Then
                    Chk = UserDr("BarFatoraEstelam")
                ElseIf FormType_Number = 17 Then
                    Chk = UserDr("BarFatoraGarmetraPayNo")
                ElseIf FormType_Number = 18 Then
                    Chk = UserDr("BarFatoraGarmetraShraNo")
                ElseIf FormType_Number = 19 Then
                    Chk = UserDr("BarCurrencyEsalShra")
                ElseIf FormType_Number = 20 Then
                    Chk = UserDr("BarCurrencyEsalPay")
                ElseIf FormType_Number = 21 Then
                    Chk = UserDr("BarWelvezoEsalHajez")
                ElseIf FormType_Number = 25 Then
                    ' Type 25 takes its right from the current session's financial transaction
                    ' rights, not from a UserDr column.
                    Chk = If(SilaFinancialTxnRights.FromCurrentSession().Access, 1, 0)
                End If
                If Chk = 1 Then
                    ' This is the second gate. The sheet must be undeleted, must belong to this
                    ' document type, and must be in the sheet list of the current user's group.
                    ' The values are joined straight into the SQL text.
                    If OBJ.CheckRecordExsist("SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & " " & _
                        "AND SheetID=" & DocumentType_Sheet & " " & _
                        "AND SheetID IN (" & _
                        "SELECT SheetID FROM TblGroupAndSheet " & _
                        "WHERE GroupNo=(" & _
                        "SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))") = False Then
                        Chk = 0
                    End If
                End If
            End If
            ' A zero from either gate shows the "no permission" message and stops here.
            If Chk = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
            End If
            ' These types all share FrmFatora. Types 7 and 24 are tested before this flag, so
            ' their own forms win.
            Dim FatoraForm As Boolean = (FormType_Number = 1 OrElse FormType_Number = 2 OrElse FormType_Number = 3 OrElse FormType_Number = 4 OrElse FormType_Number = 5 OrElse FormType_Number = 6 OrElse FormType_Number = 10 OrElse _
                                        FormType_Number = 13 OrElse FormType_Number = 14 OrElse FormType_Number = 15 OrElse FormType_Number = 16 OrElse FormType_Number = 17 OrElse FormType_Number = 18)
            ' Each branch makes a new form, sets the sheet and record ID before Show(Me) so this
            ' form becomes the owner, and turns off minimizing.
            If FormType_Number = 7 Then
                Dim FrmFatora As Form = New FrmItemJard
                CType(FrmFatora, FrmItemJard).FormType_Number = 7
                CType(FrmFatora, FrmItemJard).DocumentType_Sheet = DocumentType_Sheet
                CType(FrmFatora, FrmItemJard).SelectedFatoraID = TheNewID
                CType(FrmFatora, FrmItemJard).MinimizeBox = False
                FrmFatora.Show(Me)
            ElseIf FormType_Number = 24 Then
                Dim FrmFatora As Form = New FrmItemJardMemo
                CType(FrmFatora, FrmItemJardMemo).FormType_Number = 24
                CType(FrmFatora, FrmItemJardMemo).DocumentType_Sheet = DocumentType_Sheet
                CType(FrmFatora, FrmItemJardMemo).SelectedFatoraID = TheNewID
                CType(FrmFatora, FrmItemJardMemo).MinimizeBox = False
                FrmFatora.Show(Me)
            ElseIf FatoraForm Then
                ' FrmFatora gets no FormType_Number, unlike the item inventory forms, so it has to
                ' work out the type from the sheet and record.
                Dim FrmFatora As Form = New FrmFatora
                CType(FrmFatora, FrmFatora).DocumentType_Sheet = DocumentType_Sheet
                CType(FrmFatora, FrmFatora).SelectedFatoraID = TheNewID
                CType(FrmFatora, FrmFatora).MinimizeBox = False
                FrmFatora.Show(Me)
            ElseIf FormType_Number = 8 Or FormType_Number = 9 Then
                Dim FrmEsl As Form = New FrmEsal
                CType(FrmEsl, FrmEsal).DocumentType_Sheet = DocumentType_Sheet
                CType(FrmEsl, FrmEsal).SelectedEsalID = TheNewID
                CType(FrmEsl, FrmEsal).MinimizeBox = False
                FrmEsl.Show(Me)
            ElseIf FormType_Number = 19 Or FormType_Number = 20 Then
                Dim FrmCurrencyEsal As Form = New FrmCurrencyEsal
                CType(FrmCurrencyEsal, FrmCurrencyEsal).DocumentType_Sheet = DocumentType_Sheet
                CType(FrmCurrencyEsal, FrmCurrencyEsal).SelectedEsalID = TheNewID
                CType(FrmCurrencyEsal, FrmCurrencyEsal).MinimizeBox = False
                FrmCurrencyEsal.Show(Me)
            ElseIf FormType_Number = 11 Then
                Dim FrmQaidMally As Form = New FrmQaidMaly()
                CType(FrmQaidMally, FrmQaidMaly).DocumentType_Sheet = DocumentType_Sheet
                CType(FrmQaidMally, FrmQaidMaly).SelectedQaidMalyID = TheNewID
                CType(FrmQaidMally, FrmQaidMaly).MinimizeBox = False
                FrmQaidMally.Show(Me)
            ElseIf FormType_Number = 21 Then
                Dim FrmFatora As Form = New FrmEsalHajez()
                CType(FrmFatora, FrmEsalHajez).DocumentType_Sheet = DocumentType_Sheet
                CType(FrmFatora, FrmEsalHajez).SelectedEsalID = TheNewID
                CType(FrmFatora, FrmEsalHajez).MinimizeBox = False
                FrmFatora.Show(Me)
            ElseIf FormType_Number = 25 Then
                ' Type 25 opens through a shared method that takes Long IDs. A type that passed
                ' the checks but has no branch, for example 22 or 23, opens nothing.
                FrmFinancialVoucher.OpenFromAnywhere(Me, CLng(DocumentType_Sheet), CLng(TheNewID))
            End If

        Catch ex As Exception
            ' Any exception is shown in the error dialog, with this method's name as context. It
            ' is not rethrown.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmQaidHaraka.GridView1_DoubleClick",
                Me,
                ex.Message,
                MessageBoxIcon.Exclamation)
        End Try

    End Sub


    ''' <summary>
    ''' Runs on the group print button. It builds one row per account for the chosen filters and
    ''' shows the RptQaidHarakaGroup report.
    ''' </summary>
    Private Sub BtnFinalPrint_Click(sender As Object, e As EventArgs) Handles BtnGroupPrint.Click
        ' TheFilter limits the shown movements (aliases a and b). duplicateFilter limits the
        ' opening balance subquery (aliases y and z), so each condition must be added with the
        ' right alias.
        Dim TheFilter, duplicateFilter As String
        TheFilter = "" : duplicateFilter = ""
        ' If a sheet is chosen and allowed, both filters match that one type. Otherwise both are
        ' limited to the sheets allowed in the workspace.
        If OBJ.ToDec(SheetID.Text) <> 0 AndAlso IsWorkspaceSheetAllowed(CInt(OBJ.ToDec(SheetID.Text))) Then
            TheFilter &= " AND b.DocumentType=" & OBJ.ToDec(SheetID.Text)
            duplicateFilter &= " AND z.DocumentType=" & OBJ.ToDec(SheetID.Text)
        Else
            TheFilter &= BuildWorkspaceSheetFilter("b.DocumentType")
            duplicateFilter &= BuildWorkspaceSheetFilter("z.DocumentType")
        End If
        ' The account, cost centre, project, branch, pending and GarmetraAmalID conditions go only
        ' into TheFilter. So the opening balance ignores cost centre, project and branch, and its
        ' TreeID=c.TreeID already fixes the account.
        If OBJ.ToDec(TreeID.Text) <> 0 Then
            TheFilter &= " AND a.TreeID=" & OBJ.ToDec(TreeID.Text)
        End If
        If OBJ.ToDec(TreeCostID.Text) <> 0 Then
            TheFilter &= " AND a.TreeCostID=" & OBJ.ToDec(TreeCostID.Text)
        End If
        TheFilter &= SilaDimensionTags.ProjectCondition("a.ProjectID", ProjectID.Text)
        TheFilter &= VelratoBranchScope.ReportFilter("a.BranchID", BranchID.Text)
        ' Dates count only when both are set. The movement range includes both ends, and the
        ' opening balance takes entries strictly before FromDate. Without dates, the opening
        ' balance adds up every matching entry.
        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
            TheFilter &= " AND b.DocumentDate BETWEEN '" + Format(FromDate.EditValue, "yyyy-MM-dd") + "' AND '" + Format(ToDate.EditValue, "yyyy-MM-dd") + "' "
            duplicateFilter &= " AND z.DocumentDate < '" + Format(FromDate.EditValue, "yyyy-MM-dd") + "' "
        End If

        ' The toggle picks pending or non-pending movements. The subquery always leaves out
        ' pending entries, whatever the toggle says.
        If ChWaitHarakaOnly.IsOn = True Then TheFilter &= " AND a.DocumentWait=1" Else TheFilter &= " AND a.DocumentWait<>1"
        Dim CurrencyFilter As String = ""
        Dim CaseMoreCurrency As String = ""
        Dim CaseMelsavelCurrency As String = ""
        ' With no currency chosen, the base columns are summed. With a currency, Currma/Currda are
        ' summed but aliased as ma/da, so the loop and report read the same names. The currency
        ' condition is kept in CurrencyFilter and added after TheFilter.
        If OBJ.ToDec(CurrID.Text) = 0 Then
            CaseMoreCurrency = " SUM(ma) AS ma, SUM(da) AS da, "
            CaseMelsavelCurrency = " SUM(ma-da) "
        ElseIf OBJ.ToDec(CurrID.Text) <> 0 Then
            CaseMoreCurrency = " SUM(Currma) AS ma, SUM(Currda) AS da, "
            CaseMelsavelCurrency = " SUM(Currma-Currda) "
            CurrencyFilter = " AND a.CurrID=" & OBJ.ToDec(CurrID.Text)
            duplicateFilter &= " AND y.CurrID=" & OBJ.ToDec(CurrID.Text)
        End If
        If OBJ.ToDec(GarmetraAmalID.Text) <> 0 Then
            ' The column name has no table alias here, unlike the other conditions.
            TheFilter &= " AND GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text)
        End If
        Dim Dt As New DataTable
        ' One row per account. TreeMelsavelBefor sums debit minus credit from undeleted, non-pending
        ' entries that match duplicateFilter. TreeMelsavelAfter is the stored TblTree.TreeMelsavel, not
        ' a sum of the rows shown.
        Dim strSql As String = "SELECT a.TreeID, " & _
            "c.TreeNum, " & CaseMoreCurrency & _
            " (SELECT ISNULL(" & CaseMelsavelCurrency & ", 0) FROM TblQaid y " & _
            "JOIN TblQaidNo z On y.QaidID=z.QaidID " & _
            "WHERE TreeID=c.TreeID " & duplicateFilter & " AND z.DocumentWait<>1 AND z.Del<>1) " & _
            "As TreeMelsavelBefor, " & _
            "c.TreeMelsavel As TreeMelsavelAfter, " & _
            "c.TreeName " & _
            "FROM TblQaid a JOIN TblQaidNo b ON a.QaidID=b.QaidID " & _
            "JOIN TblTree c ON a.TreeID=c.TreeID " & _
            "WHERE b.Del<>1 " & _
            TheFilter & CurrencyFilter & _
            " GROUP BY a.TreeID, c.TreeID, c.TreeName, c.TreeNum, " & _
            "c.TreeNum, c.TreeMelsavel"

        Dt = OBJ.GetDataTable(strSql)

        ' Null totals become 0 first, so ToDec and Format never get DBNull. Debit and credit are
        ' shown as absolute values with three decimals, so a credit total of -12.5 shows as
        ' 12.500.
        For r As Integer = 0 To Dt.Rows.Count - 1
            If IsDBNull(Dt.Rows(r)("ma")) Then Dt.Rows(r)("ma") = 0
            If IsDBNull(Dt.Rows(r)("da")) Then Dt.Rows(r)("da") = 0
            If IsDBNull(Dt.Rows(r)("TreeMelsavelBefor")) Then Dt.Rows(r)("TreeMelsavelBefor") = 0
            If IsDBNull(Dt.Rows(r)("TreeMelsavelAfter")) Then Dt.Rows(r)("TreeMelsavelAfter") = 0
            Dt.Rows(r)("ma") = Format(Math.Abs(OBJ.ToDec(Dt.Rows(r)("ma"))), "n3")
            Dt.Rows(r)("da") = Format(Math.Abs(OBJ.ToDec(Dt.Rows(r)("da"))), "n3")
            Dt.Rows(r)("TreeMelsavelBefor") = OBJ.ToDec(Dt.Rows(r)("TreeMelsavelBefor"), "n3")
            Dt.Rows(r)("TreeMelsavelAfter") = OBJ.ToDec(Dt.Rows(r)("TreeMelsavelAfter"), "n3")
        Next
        ' The report parameters get the raw date editor values, which may be Nothing when no range
        ' was chosen.
        Dim rptQaidHaraka As New RptQaidHarakaGroup
        rptQaidHaraka.Parameters("FromDate").Value = FromDate.EditValue
        rptQaidHaraka.Parameters("ToDate").Value = ToDate.EditValue

        rptQaidHaraka.DataSource = Dt

        ' ShowDialog blocks, so the history entry is written only after the viewer is closed.
        FrmReport.docViewer.DocumentSource = rptQaidHaraka
        FrmReport.docViewer.Refresh()
        FrmReport.ShowDialog()
        SetUserHistory(0, 0, "طباعة تقرير  ", "طباعة تقرير الحركة المجمع عند الساعة: " & Now & " ")
    End Sub

    ''' <summary>
    ''' The delete button marks the click, so the Click handler that follows ignores it. It then
    ''' acts as a Delete key press to clear the pair. Otherwise it opens the cost-centre picker in a
    ''' modal dialog.
    ''' </summary>
    Private Sub TreeCostName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If TreeCostName.ReadOnly = False Then
            Dim TreeSearchedText As String = TreeCostName.Text.Trim

            Dim FrmSearch As New FrmTreeCost
            FrmSearch.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
            FrmSearch.ShowDialog()
            ' A returned number of 0 means nothing was picked, so the current ID and name stay as
            ' they are.
            If FrmSearch.ReturnedNo <> 0 Then
                TreeCostID.Text = FrmSearch.ReturnedNo
                TreeCostName.Text = FrmSearch.ReturnedName
                TreeCostName.Text.Trim()
            End If
        End If
    End Sub

    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        ' Enter in an empty box, Up or Down opens the picker. It is called with Nothing arguments,
        ' so the delete-button test gets no event data.
        If (e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then TreeCostName_ButtonClick(Nothing, Nothing) : Exit Sub
        ' Back and Delete clear both the name and the ID only when the box is not in Standard text
        ' style, where the name cannot be typed freely. Without this, a stale ID could stay behind
        ' a blank name.
        If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso _
            DirectCast(TreeCostName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeCostName.Text = ""
            TreeCostID.Text = ""
        End If
    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        ' The click that follows a delete-button press is used up here, so clearing does not
        ' reopen the picker.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If DirectCast(TreeCostName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then TreeCostName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Works like the cost-centre picker. It lists undeleted currencies, with the ID used as both
    ''' key and number. After a pick it reruns the search, so the grid uses the new currency.
    ''' </summary>
    Private Sub CurrName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CurrName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            CurrName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If CurrName.ReadOnly = False Then
            Dim FrmSearch As New FrmSearch
            FrmSearch.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name FROM TblCurrency WHERE Del<>1"
            FrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
            FrmSearch.ShowDialog()
            If FrmSearch.ReturnedNo <> 0 Then
                CurrID.Text = FrmSearch.ReturnedNo
                CurrName.Text = FrmSearch.ReturnedName
                Me.BtnSearch_Click(Nothing, Nothing)
            End If
        End If
    End Sub
End Class
