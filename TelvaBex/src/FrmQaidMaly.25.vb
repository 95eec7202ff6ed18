' Toolbar handlers here act on the focused line of the journal-entry grid. They can re-price its
' currency rate, open the movements window for its account, load it back into the line editors, or
' delete it. QaidLastMotajara does something different: it writes a whole set of lines straight
' into TblQaid, one for each non-zero trading-account balance plus stock rows, and then a
' balancing pair built from the difference between the ma and da totals. The grid handlers read
' the focused row through GridView1, using either the quick-grid line object or the bound DataRow
' depending on QaidQuickGridEnabled. Database error texts are gathered in the shared ERR and shown
' through FrmVelratoErrorDetails.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls.Expressions
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraRichEdit.InternalDocumentServer
Imports OsamaNameSpace

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BarChangeCurrSarf_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' Stops before anything is read when rate editing is not allowed for the current line.
        If Not QaidLineCurrencyRateEditable() Then Return

        ' There are two grid modes: the quick grid edits a line object and the other edits the
        ' bound DataRow. Each path ends by running its own change handling so that dependent
        ' values follow the new rate.
        If QaidQuickGridEnabled Then
            Dim line = QaidQuickCurrentLine()
            If IsNothing(line) Then Return

            ' ResolveDocumentCurrencyRate returns Nothing when no rate is chosen, and the line is
            ' then left untouched.
            Dim newCurrSarf = TelvaBexModule.ResolveDocumentCurrencyRate(Me, line.CurrID, line.CurrName, line.CurrSarf, True)
            If newCurrSarf Is Nothing Then Return

            line.CurrSarf = newCurrSarf.Value
            ' The currency display text is rebuilt from the new rate before the cell-change
            ' handler runs for colCurrSarf on the focused row.
            line.CurrName = QaidQuickCurrencyDisplay(line.CurrName, line.CurrSarf)
            QaidQuickHandleCellValueChanged(GridView1.FocusedRowHandle, colCurrSarf)
            Return
        End If

        Dim rowIndex = GridView1.FocusedRowHandle
        Dim dr = QaidGridGetDataRow(rowIndex)
        If IsNothing(dr) Then Return

        Dim currSarfValue = TelvaBexModule.ResolveDocumentCurrencyRate(Me, QaidGridLong(dr, "CurrID"), QaidGridText(dr, "CurrName"), QaidGridDec(dr, "CurrSarf"), True)
        If currSarfValue Is Nothing Then Return

        ' QaidGridInternalUpdate is raised while the field is written and the row refreshed, and
        ' the Finally lowers it even if either step throws. Normalization and the totals refresh
        ' run only after the flag is back to False.
        QaidGridInternalUpdate = True
        Try
            QaidGridSetField(dr, "CurrSarf", currSarfValue.Value)
            GridView1.RefreshRow(rowIndex)
        Finally
            QaidGridInternalUpdate = False
        End Try
        QaidGridNormalizeRow(rowIndex, colCurrSarf.Name, Nothing)
        QaidGridRefreshTotalsFromRows()
    End Sub


    ''' <summary>
    ''' فتح نافذة حركات البند (TblTreeHaraka) للبند المحدد في سطر القيد
    ''' </summary>
    Private Sub BarTreeHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarTreeHaraka.ItemClick
        Try
            ' The permission check runs only when UserDr is loaded; with no user row the window
            ' opens without it.
            If Not IsNothing(UserDr) Then
                If UserDr("BarTreeHaraka") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            ' The account ID is read from the focused cell's display text, and a result of 0 opens
            ' nothing.
            Dim selectedTree = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colTreeID))
            If selectedTree = 0 Then Exit Sub

            ' The window is seeded with the system currency, not the line's own currency.
            Dim TreeHakara As New FrmTreeHaraka With {
                .SelectedTreeID = CLng(selectedTree),
                .SelectedCurrID = CLng(SysCurrID),
                .SelectedCurrName = CStr(SysCurrName),
                .MinimizeBox = False
            }
            ' The window is shown modally, so Dispose runs only after the user closes it.
            TreeHakara.ShowDialog(Me)
            TreeHakara.Dispose()

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", ex, "FrmQaidMaly.BarTreeHaraka_ItemClick", Me, "", "")
        End Try
    End Sub

    Private Sub BareditQaid_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarEditQaid.ItemClick
        If BarQaidTaswya = True Then Exit Sub
        Try
            If Not GroupQaidRow.Enabled Then Exit Sub 'في حالة تعطيل الغروب

            ' A non-zero IDNumber in the editor stops the load, so a line already held in the
            ' editors is not replaced.
            If OBJ.ToDec(IDNumber.Text) <> 0 Then Exit Sub

            Dim IDNum = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colIDNumber))
            If IDNum = 0 Then Exit Sub
            ' SkipSetIsDirty stays True for the whole load and is set back to False after the
            ' error report.
            SkipSetIsDirty = True

            ' Each subquery adds a display column for the editors: account number and name, cost
            ' centre, project, operation and its state, and currency name. ProjectID and
            ' ProjectItemID become empty text when zero or null. The project item column exists
            ' only when SilaDimensionUi.ProjectItemsReady() is true.
            Dim Sql As String = "SELECT *, " _
                & "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, " _
                & "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, " _
                & "CASE WHEN ISNULL(a.ProjectID,0)>0 THEN CONVERT(nvarchar(20),a.ProjectID) ELSE N'' END AS QaidProjectID, " _
                & If(SilaDimensionUi.ProjectItemsReady(), "CASE WHEN ISNULL(a.ProjectID,0)>0 AND ISNULL(a.ProjectItemID,0)>0 THEN CONVERT(nvarchar(20),a.ProjectItemID) ELSE N'' END AS QaidProjectItemID, ", "") _
                & "(SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS QaidProjectName, " _
                & "(SELECT CONVERT(nvarchar,GarmetraAmalID) + ' - ' + GarmetraAmalName FROM TblGarmetraAmal WHERE GarmetraAmalID=a.GarmetraAmalID) AS GarmetraAmalName, " _
                & "(SELECT GarmetraAmalState FROM TblGarmetraAmal WHERE GarmetraAmalID=a.GarmetraAmalID) AS GarmetraAmalState, " _
                & "(SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID) AS CurrName " _
                & " FROM TblQaid a " _
                & "WHERE IDNumber=" & IDNum _
                & " AND QaidID=" & CLng(OBJ.ToDec(QaidID.Text))

            ' QaidLoadLegacyLineEditors returns an error text, and an empty string means success.
            ERR = QaidLoadLegacyLineEditors(Sql, CLng(IDNum))

            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.BareditQaid_ItemClick", Me, ERR, "")
            End If

            SkipSetIsDirty = False

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", ex, "FrmQaidMaly.BareditQaid_ItemClick", Me, "", "")
        End Try
    End Sub

    Private Sub BarDeleteQaid_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarDeleteQaid.ItemClick
        Try
            ' Deletion is gated by the movement-edit permission rather than a separate one.
            If Not QaidUserCanEditMovement() Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim IDNum = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colIDNumber))
            If IDNum = 0 Then Exit Sub

            ' Only the focused line's IDNumber is passed; the removal itself happens in
            ' DeleteQaidRow.
            DeleteQaidRow(CLng(IDNum))
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال الحذف. أعد فتح المستند للتحقق من حالته وصلاحيتك قبل تكرار العملية.", ex, "FrmQaidMaly.BarDeleteQaid_ItemClick", Me, "", "")
        End Try
    End Sub

    Sub QaidLastMotajara()
        ' Reads every trading-type account whose currency balance is non-zero, together with its
        ' currency, cost centre and average rate.
        Dim SqlCurr As String = "SELECT a.TreeID, a.TreeType, b.CurrID, b.TreeCostID, b.TreeCurrMelsavel, b.AvgCurrSarf " _
            & "FROM TblTree a " _
            & "JOIN TblTreeMelsavel b ON a.TreeID=b.TreeID " _
            & "WHERE TreeCurrMelsavel<>0 AND a.TreeType=N'متاجرة' " _
            & "ORDER BY b.TreeCurrMelsavel "
        Dim dtCurr = OBJ.GetDataTable(SqlCurr)
        ' With no trading balances the routine stops before stock is considered, even when stock
        ' exists.
        If IsNothing(dtCurr) OrElse dtCurr.Rows.Count = 0 Then
            XtraMessageBox.Show("لا يوجد أرصدة لجلبهـا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim InventoryValue = OBJ.ToDec(0, "n3")
        Dim InventorySaldo = OBJ.ToDec(0, "n3")
        Dim CurrID As Long, TreeCostID As Long, TreeID As Long

        ' Periodic stock applies only when ProgDr TreeType is 1 and TreeJardType is 0; otherwise
        ' InventorySaldo stays 0 and no opening-stock row is added.
        If OBJ.ToDec(ProgDr("TreeType")) = 1 And ProgDr("TreeJardType") = 0 Then
            ' جرد دوري: نجمّع صافي حركات الأصناف بالتكلفة في مستندات الأثر الدوري تحت جرد أول المدة
            Dim SqlBalance As String = "SELECT (SUM(a.KmiaShra*ItemCost)-SUM(a.KmiaPay*ItemCost)) AS ItemMelsavel " _
                & "FROM TblFatoraHaraka a " _
                & "JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " _
                & "JOIN TblSheet s ON a.DocumentType=s.SheetID  " _
                & "WHERE  s.DocumentType=6  " _
                & " AND  b.DocumentWait<>1 AND b.Del<>1 "
            InventorySaldo = OBJ.ToDec(OBJ.GetValue(SqlBalance, "ItemMelsavel"), "n3")
        End If

        ' InventoryValue is computed in every mode from TblItem and its sign is flipped. A stock
        ' value of 1,200 becomes -1,200 and is therefore posted on the ma side.
        InventoryValue = OBJ.ToDec(OBJ.GetValue("SELECT FORMAT(SUM(ItemMelsavel*ItemCost),'n3') AS Almakhzon FROM TblItem", "Almakhzon"), "n3")
        InventoryValue *= -1


        CurrID = 0 : TreeCostID = 0 : TreeID = 0
        ' Saldo2 is 1 for the system currency and the row's average rate otherwise; the closing
        ' lines are posted in the system currency with a rate of 1.
        Dim ma As Decimal = 0, da As Decimal = 0, Saldo2 As Decimal = 1
        ' في حالة الجرد الدوري
        If InventorySaldo <> 0 Then
            ' Rows.Add is positional, so values must follow the SqlCurr column order: TreeID,
            ' TreeType, CurrID, TreeCostID, TreeCurrMelsavel, AvgCurrSarf.
            dtCurr.Rows.Add(TreeDr("TreeID_MakhzonFirst"), "ميزانية", SysCurrID, 0, InventorySaldo, 1)
        End If
        ' في حالة الجرد المستمر
        If InventoryValue <> 0 Then
            dtCurr.Rows.Add(TreeDr("TreeID_MakhzonLast"), "ميزانية", SysCurrID, 0, InventoryValue, 1)
        End If

        ' Re-sorting places the added stock rows among the account rows by balance, so lines are
        ' inserted from the most negative balance upward.
        dtCurr.DefaultView.Sort = "TreeCurrMelsavel ASC"
        dtCurr = dtCurr.DefaultView.ToTable
        For n As Integer = 0 To dtCurr.Rows.Count - 1
            TreeID = OBJ.ToDec(dtCurr.Rows(n).Item("TreeID"))
            CurrID = OBJ.ToDec(dtCurr.Rows(n).Item("CurrID"))
            TreeCostID = OBJ.ToDec(dtCurr.Rows(n).Item("TreeCostID"))
            Saldo2 = If(CurrID = CLng(SysCurrID), 1, OBJ.ToDec(dtCurr.Rows(n).Item("AvgCurrSarf")))
            ' The sign of the balance picks the side: -250 gives ma 250 and da 0, while +250 gives
            ' ma 0 and da 250. Rows with a zero balance are skipped.
            If OBJ.ToDec(dtCurr.Rows(n).Item("TreeCurrMelsavel")) < 0 Then
                ma = Math.Abs(OBJ.ToDec(dtCurr.Rows(n).Item("TreeCurrMelsavel")))
                da = 0
            ElseIf OBJ.ToDec(dtCurr.Rows(n).Item("TreeCurrMelsavel")) > 0 Then
                ma = 0
                da = Math.Abs(OBJ.ToDec(dtCurr.Rows(n).Item("TreeCurrMelsavel")))
            Else
                Continue For
            End If

            ' Each line is written with DocumentWait 1 and the form's QaidID, sheet type, document
            ' ID, note and Del value. Currma and Currda keep the currency amount, while ma and da
            ' hold that amount times CurrSarf; for example, 250 at 3.75 gives 937.5.
            Dim _AddRow = New Dictionary(Of String, Object) From {
                {"QaidID", QaidID.Text},
                {"DocumentType", DocumentType_Sheet},
                {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
                {"TreeID", TreeID},
                {"TreeCostID", OBJ.ToDec(TreeCostID)},
                {"Currma", ma},
                {"Currda", da},
                {"ma", ma * OBJ.ToDec(Saldo2)},
                {"da", da * OBJ.ToDec(Saldo2)},
                {"DocumentWait", 1},
                {"Note", QaidNote.Text},
                {"CurrID", OBJ.ToDec(CurrID)},
                {"CurrSarf", OBJ.ToDec(Saldo2)},
                {"Del", OBJ.ToDec(Del.Text)}
                }
            ' Each insert's result is appended to ERR after a line break, and the final Trim check
            ' ignores the breaks left by empty results.
            ERR &= vbCrLf & OBJ.AddFieldRow("TblQaid", _AddRow)
        Next

        '=======================================================
        Dim CashSql As String = "SELECT SUM(Ma-Da) AS AlfarqAlmaly FROM TblQaid WHERE QaidID=" & OBJ.ToDec(QaidID.Text) & " AND DocumentType=" & DocumentType_Sheet & ""
        ' Sums ma minus da over every line of this QaidID and sheet type now in TblQaid, so lines
        ' already stored under the same QaidID count too.
        Dim AlfarqAlmaly = OBJ.ToDec(OBJ.GetValue(CashSql, "AlfarqAlmaly"))
        Saldo2 = 1
        CurrID = SysCurrID
        ' The difference goes on the opposite side to balance the entry. If ma totals 500 and da
        ' 800, the difference is -300 and the trading account gets ma 300. When the difference is
        ' 0, ma and da keep the loop's last values, but no balancing line is written.
        If AlfarqAlmaly < 0 Then
            ma = Math.Abs(AlfarqAlmaly)
            da = "0.000"
        ElseIf AlfarqAlmaly > 0 Then
            da = Math.Abs(AlfarqAlmaly)
            ma = "0.000"
        End If

        ' The trading account is found by its exact name rather than by type.
        TreeID = OBJ.ToDec(OBJ.GetValue("SELECT TreeID FROM TblTree WHERE TreeName=N'متاجرة'", "TreeID"))

        ' TreeCostID still holds the value of the last row processed in the loop.
        Dim AddRow = New Dictionary(Of String, Object) From {
            {"QaidID", QaidID.Text},
            {"DocumentType", DocumentType_Sheet},
            {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
            {"TreeID", TreeID},
            {"TreeCostID", OBJ.ToDec(TreeCostID)},
            {"Currma", ma},
            {"Currda", da},
            {"ma", ma * OBJ.ToDec(Saldo2)},
            {"da", da * OBJ.ToDec(Saldo2)},
            {"DocumentWait", 1},
            {"Note", QaidNote.Text},
            {"CurrID", OBJ.ToDec(CurrID)},
            {"CurrSarf", OBJ.ToDec(Saldo2)},
            {"Del", OBJ.ToDec(Del.Text)}
            }
        If AlfarqAlmaly <> 0 Then
            ERR &= vbCrLf & OBJ.AddFieldRow("TblQaid", AddRow)
        End If


        '=======================================================
        If AlfarqAlmaly > 0 Then
            ' The second line reverses the sides. With -300 the gross-income account gets da 300,
            ' so the pair nets to zero while the first line balances the entry.
            ma = Math.Abs(AlfarqAlmaly)
            da = "0.000"
        ElseIf AlfarqAlmaly < 0 Then
            da = Math.Abs(AlfarqAlmaly)
            ma = "0.000"
        End If

        ' The gross-income account is also looked up by its exact name.
        TreeID = OBJ.ToDec(OBJ.GetValue("SELECT TreeID FROM TblTree WHERE TreeName=N'مجمل الدخل'", "TreeID"))

        Dim AddRow2 = New Dictionary(Of String, Object) From {
            {"QaidID", QaidID.Text},
            {"DocumentType", DocumentType_Sheet},
            {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
            {"TreeID", TreeID},
            {"TreeCostID", OBJ.ToDec(TreeCostID)},
            {"Currma", ma},
            {"Currda", da},
            {"ma", ma * OBJ.ToDec(Saldo2)},
            {"da", da * OBJ.ToDec(Saldo2)},
            {"DocumentWait", 1},
            {"Note", QaidNote.Text},
            {"CurrID", OBJ.ToDec(CurrID)},
            {"CurrSarf", OBJ.ToDec(Saldo2)},
            {"Del", OBJ.ToDec(Del.Text)}
            }
        If AlfarqAlmaly <> 0 Then
            ERR &= vbCrLf & OBJ.AddFieldRow("TblQaid", AddRow2)
        End If

        ' Errors are reported once after all inserts, and nothing here removes lines added before
        ' a failure.
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.QaidLastMotajara", Me, ERR, "")
        End If
    End Sub

End Class
