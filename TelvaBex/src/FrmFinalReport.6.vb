' Runs the final-accounts search: it validates the period, asks whether to refresh stock value,
' then loads the accounts on a background task and binds the results to five grids and the
' statement views. Inputs are read from controls on the UI thread before the task starts, and only
' plain values reach the worker. The number-format snapshot taken inside the task is shared with
' the formatting and display steps afterwards, so loaded data and shown precision match.
Imports DevExpress.DataProcessing.InMemoryDataProcessor
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout.Utils
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraTreeList.Nodes
Imports ZaldaTor
Imports ZaldaTorData

Partial Public Class FrmFinalReport
    Inherits XtraForm

    Private Async Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSearch.Click
        ' A period must have both ends or neither: exactly one filled date is rejected, while two
        ' empty dates pass and run unbounded.
        If (FromDate.EditValue = Nothing And ToDate.EditValue <> Nothing) Or (FromDate.EditValue <> Nothing And ToDate.EditValue = Nothing) Then
            XtraMessageBox.Show("خـطـأ... الرجـاء إدخال تـاريـخ بدايـة ونـهايـة الفترة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Try
            ' Defaults to No, and Button2 pre-selects No, so dismissing the prompt skips the
            ' refresh.
            Dim RefreshBalances As DialogResult = DialogResult.No
            Dim ConfirmRefresh As String = "هل تـريـد تحـديث قيـمة المـخزون قـبـل عرض الـحـسابـات الـختـامـيـة ؟"
            RefreshBalances = XtraMessageBox.Show(ConfirmRefresh, "تأكيد تحديث قيمة المخزون", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)

            ' تـجهيز متـغيـرات الـقـيـم المـدخلة
            Dim f_fromdate As Object = Me.FromDate.EditValue
            Dim f_ToDate As Object = Me.ToDate.EditValue
            ' The cost-centre value is parsed once here, then passed as Long to the output context
            ' and as Decimal to the load scope.
            Dim f_TreeCostID As Object = TelvaBexModule.OBJ.ToDec(TreeCostID.Text)
            Dim f_ProjectID As Long = SilaDimensionTags.ToId(ProjectID.Text)
            Dim f_BranchID As Long = SilaDimensionTags.ToId(BranchID.Text)
            ' The same branch selection is turned into two filters, one on alias a and one on
            ' alias b, for the queries that use each alias.
            Dim branchFilterJr As String = VelratoBranchScope.ReportFilter("a.BranchID", BranchID.Text)
            Dim branchFilterTr As String = VelratoBranchScope.ReportFilter("b.BranchID", BranchID.Text)
            ' Captions and today's date are fixed now, so the printed headings reflect the inputs
            ' at click time.
            Dim accountOutput As New SilaFinalAccountsOutputContext(f_fromdate, f_ToDate, CLng(f_TreeCostID), f_ProjectID, f_BranchID,
                                                                    TreeCostName.Text, ProjectName.Text, SilaDimensionUi.BranchTitleSuffix(BranchID, BranchName, "  الفرع: "), Convert.ToString(SysCompanyName), Date.Today)
            ' Disabled while awaiting so a second click cannot start an overlapping load; both the
            ' success and error paths re-enable it.
            BtnSearch.Enabled = False

            ' A failure to show the wait form is ignored so it cannot stop the search.
            Try
                SplashScreenManager.ShowDefaultWaitForm(Nothing, Nothing)
            Catch
            End Try

            ' Page visibility is read here because the background task must not touch controls.
            Dim StatusTashgeel As Boolean = PageTashgeel.PageVisible 'ظهور زر الترحيل

            ' Assigned inside the task; reading it after the Await is safe because the await
            ' completes only after the task finishes.
            Dim numberFormatSnapshot As VelratoNumberFormat.Snapshot = Nothing
            Dim ds = Await System.Threading.Tasks.Task.Run(Function() As SilaFinalAccountsResult
                                                               ' A separate data-access object with a copied
                                                               ' connection string keeps the worker off the shared
                                                               ' connection object.
                                                               Dim db As New SilaDataAccess
                                                               db.SQLconn.ConnectionString = OBJ.SQLconn.ConnectionString
                                                               ' Freeze the number precision used for the loaded data.
                                                               numberFormatSnapshot = VelratoNumberFormat.Capture(db.SQLconn.ConnectionString)
                                                               ' Balances are prepared before Load, so a Yes answer
                                                               ' makes the loaded figures use refreshed stock
                                                               ' values.
                                                               PrepareFinalAccountBalances(db, RefreshBalances = DialogResult.Yes)
                                                               Return VelratoFinalAccountsService.Load(New SilaFinalAccountsScope(
                                                                       db.SQLconn.ConnectionString,
                                                                       f_fromdate,
                                                                       f_ToDate,
                                                                       CDec(f_TreeCostID),
                                                                       f_ProjectID,
                                                                       branchFilterJr,
                                                                       branchFilterTr,
                                                                       CDec(db.ToDec(ProgDr("TreeType"))),
                                                                       CDec(db.ToDec(ProgDr("TreeJardType"))),
                                                                       TreeDr,
                                                                       StatusTashgeel))
                                                           End Function)
            Dim TotalDS As DataSet = ds.LegacyTables

            BtnSearch.Enabled = True
            ' The transfer button is enabled only when it is visible.
            BtnTarhel.Enabled = BtnTarhel.Visible

            Try
                SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try

            ' Each grid is rebound only if its table exists; otherwise it keeps its previous data.
            If TotalDS.Tables.Contains("MotajaraDt") Then Me.GridControl1.DataSource = TotalDS.Tables("MotajaraDt")
            If TotalDS.Tables.Contains("ArbahDt") Then Me.GridControl2.DataSource = TotalDS.Tables("ArbahDt")
            If TotalDS.Tables.Contains("MezaniaDt") Then Me.GridControl3.DataSource = TotalDS.Tables("MezaniaDt")
            If TotalDS.Tables.Contains("TashgeelDt") Then Me.GridControl4.DataSource = TotalDS.Tables("TashgeelDt")
            If TotalDS.Tables.Contains("AldakhlDt") Then Me.GridControl5.DataSource = TotalDS.Tables("AldakhlDt")
            ' Formatting is applied before the statements are displayed, using the same snapshot.
            ConfigureFinalReportNumbers(numberFormatSnapshot)
            DisplayFinalAccountStatements(ds, accountOutput, numberFormatSnapshot)
        Catch ex As Exception
            ' The error path also closes the wait form and re-enables search, so a failed load
            ' leaves the form usable.
            Try
                SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try
            ShowMessage(ex.Message, "خطأ")
            BtnSearch.Enabled = True
        End Try
    End Sub

End Class
