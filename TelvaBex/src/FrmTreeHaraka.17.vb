' Builds and shows a claim statement report for the insurance company account selected on the
' form, covering the chosen date range. It first makes sure the statement search result is
' current, re-running the search once if needed. It then queries invoice lines that have posted
' journal entries and fills a report with them, along with title, branch and user parameters.
' Finally it logs the print action and opens the report in the shared report viewer.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen
Partial Public Class FrmTreeHaraka
    Inherits XtraForm

    Private Async Sub BtnPrintMotalaba_Click(sender As Object, e As EventArgs) Handles BtnPrintMotalaba.Click
        If Not EnsureStatementScopeForAction() Then
            Exit Sub
        End If

        ' A stale result triggers one search; the condition below re-checks currency, so a search
        ' that still leaves it stale ends the action silently.
        If Not StatementResultIsCurrent() Then
            Await PerformSearchAsync()
        End If

        ' VB evaluates the chained comparison as (SelectedTreeParentID = TreeDr(...)) = False, so
        ' the action exits unless the selected parent matches that row value, the account number
        ' is non-zero and both dates are set.
        If Not StatementResultIsCurrent() OrElse Not HospitalColumns OrElse SelectedTreeParentID = TreeDr("TreeID_HospitalCompany") = False OrElse OBJ.ToDec(TreeID.Text) = 0 OrElse FromDate.EditValue = Nothing OrElse ToDate.EditValue = Nothing Then
            Exit Sub
        End If
        Try

            SplashScreenManager.ShowDefaultWaitForm()

            ' BETWEEN includes both endpoints, and the dates are compared as date-only text.
            Dim st As String = " AND k.SaveDate BETWEEN '" & Format(CDate(FromDate.EditValue), "yyyy-MM-dd") & "' AND '" & Format(CDate(ToDate.EditValue), "yyyy-MM-dd") & "' "
            ' Each invoice line yields its total, paid amount and remainder. For example, Sum 100
            ' and SumAlmadfo 30 give albaky 70.000. The EXISTS clause keeps only invoices that
            ' have a non-deleted, non-waiting journal entry on a sheet of DocumentType 22,
            ' narrowed by the account constraint.
            Dim qu As String = "SELECT k.FatoraID AS DocNo, k.SaveDate, ISNULL(s.EmpID, 0) AS EmpID, ISNULL(s.SickName, N'-') AS SickName, ISNULL(emp.SickName, N'-') AS EmpName, ISNULL(d.DocName, N'بدون') AS DocName, ISNULL(d.Takhasos, N'-') AS alsefa, h.ItemName, CAST(ISNULL(h.Sum, 0) AS decimal(18, 3)) AS [sum], CAST(ISNULL(h.SumAlmadfo, 0) AS decimal(18, 3)) AS SumAlmadfo, CAST(ISNULL(h.Sum, 0)-ISNULL(h.SumAlmadfo, 0) AS decimal(18, 3)) AS albaky FROM TblFatoraHaraka h JOIN TblKhedma k ON h.FatoraID=k.FatoraID LEFT JOIN TblSick s ON k.SickNo =s.SickNo LEFT JOIN TblSick emp ON s.EmpID=emp.EmpID AND emp.CardType=N'الموظف' LEFT JOIN TblDoctor d ON h.DocNo =d.DocNo WHERE k.Del<>1 AND (h.HideRow=0 OR h.HideRow IS NULL) " & st & " AND EXISTS (SELECT TOP(1) q.QaidID FROM TblQaid q JOIN TblQaidNo n ON q.QaidID=n.QaidID JOIN TblSheet sh ON q.DocumentType=sh.SheetID WHERE q.Del<>1 AND n.Del<>1 AND n.DocumentWait<>1 AND sh.DocumentType=22 AND q.DocumentID=k.FatoraID AND q.DocumentType=h.DocumentType " & Me.StatementMedicalJournalConstraint(OBJ.ToDec(Me.TreeID.Text)) & ") ORDER BY k.SaveDate, k.FatoraID, h.IDNumber"
            Dim dt As DataTable = OBJ.GetDataTable(qu)
            ' Exiting here still runs Finally, so the wait form closes.
            If IsNothing(dt) OrElse dt.Rows.Count = 0 Then Exit Sub

            Dim report As New Rpt_com_motalaba()
            VelratoReportBranding.ApplyFooter(report)
            report.DataSource = dt
            Dim Titel As String = TreeName.Text
            Try
                ' Keeps the text after the first hyphen, so "120-Alpha" becomes "Alpha". A failure
                ' keeps the full name.
                Titel = If(TreeName.Text.Contains("-"), TreeName.Text.Substring(TreeName.Text.IndexOf("-"c) + 1).Trim(), TreeName.Text.Trim())
            Catch
            End Try
            Dim name_com As String = OBJ.GetValue("SELECT TOP(1) ComTamenName FROM TblCompany WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "ComTamenName")
            ' Falls back to ComName when ComTamenName is blank.
            If name_com.Trim = "" Then
                name_com = OBJ.GetValue("SELECT TOP(1) ComName FROM TblCompany WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "ComName")
            End If
            report.Parameters("titel").Value = "كـشـف مطالبة لـشـركـة : " & Titel & If(name_com.Trim <> "", " / " & name_com, "")
            report.Parameters("FromDate").Value = Me.FromDate.EditValue
            report.Parameters("ToDate").Value = Me.ToDate.EditValue
            report.Parameters("name1").Value = VelratoBranchInfoProvider.InfoValue(Me.BranchID.Text, "Titel")
            report.Parameters("name2").Value = VelratoBranchInfoProvider.InfoValue(Me.BranchID.Text, "SubTitel")
            report.Parameters("address").Value = VelratoBranchInfoProvider.InfoValue(Me.BranchID.Text, "Adress")
            report.Parameters("UserName").Value = UserCaption
            report.PicLogo.ImageUrl = Application.StartupPath & "\rsc\" & VelratoBranchInfoProvider.InfoValue(Me.BranchID.Text, "ImagePath")
            Call SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ كشف مطالبة ] للحساب: [ " & Me.TreeName.Text.Trim() & " ]  عند الساعة: " & Now & " ")

            report.DisplayName = "كشف مطالبة"
            FrmReport.DocumentTitel = "كشف مطالبة"
            FrmReport.DocumentNo = ""
            FrmReport.HesabNum = Me.TreeID.Text
            FrmReport.reciver_number = Me.MobileNo.Text
            ' The document must be generated before the viewer receives it.
            report.CreateDocument()
            FrmReport.docViewer.DocumentSource = report
            FrmReport.docViewer.Refresh()
            FrmReport.ShowDialog()

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطـأ في طباعة كشف المطالبة.", ex, "FrmTreeHaraka.BtnPrintMotalaba_Click", Me, "خطـأ في طباعة كشف المطالبة" & vbNewLine & ex.Message, MessageBoxIcon.Hand, "")
        Finally
            ' The close is guarded so that a failure here cannot replace the original error
            ' handling.
            Try

                SplashScreenManager.CloseDefaultWaitForm()

            Catch
            End Try
        End Try

    End Sub

End Class
