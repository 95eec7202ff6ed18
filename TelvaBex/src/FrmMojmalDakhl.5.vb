' Runs the sales-and-returns profit report. A search click turns the filter controls into one
' parameterised SQL query over invoice headers, invoice lines, item master and units, joined to a
' per-line profit allocation, and binds the result to the grid. In a restricted session the same
' query is run again through the business loader, and rows the user cannot see are folded into
' summary figures, including a per-invoice unallocated amount. Period expenses under the expense
' account tree are loaded in a separate query unless the profit security numbers pin a store with
' no store change. A version counter and a running flag keep stale or overlapping searches from
' overwriting newer results.
Imports ZaldaTor.Core
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmMojmalDakhl
    Inherits XtraForm

    ''' <summary>
    ''' Async so the UI stays responsive while queries run; every early exit uses Exit Try so
    ''' Finally still releases the input suspension and the running flag.
    ''' </summary>
    Private Async Sub BtnSearch_Click(sender As Object, e As EventArgs) Handles BtnSearch.Click
        ' A second click while a search is in flight is ignored rather than queued.
        If _reportQueryRunning Then Return
        _reportQueryRunning = True
        ' Declared outside Try so Finally can dispose it even when the query throws after inputs
        ' were suspended.
        Dim filterDisposable As IDisposable = Nothing

        Try
            ' Without profit permission the grid and footer are cleared first, so figures from an
            ' earlier search do not stay on screen behind the warning.
            If Not CanViewProfitAmounts() Then
                GridControl1.DataSource = Nothing
                RefreshIncomeFooter()
                XtraMessageBox.Show("ليست لديك صلاحية عرض بيانات أرباح الفواتير.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Try
            End If

            ' Both filter strings share this one parameter list and one command, so every
            ' parameter name added below must be unique.
            Dim Param As New List(Of SqlClient.SqlParameter)
            ' ItemFilterWhere collects conditions on header a and line b, starting from the
            ' movement access filter; CostScopeWhere collects conditions on item master c. Both
            ' are appended in that order after the query's fixed WHERE.
            Dim ItemFilterWhere As String = SilaInventoryReportQueryPolicy.MovementAccessFilter("a", "b")
            Dim CostScopeWhere As String = ""
            ' OBJ.ToDec returning zero, as for an empty box, means no filter; the other ID boxes
            ' below follow the same convention.
            If OBJ.ToDec(TreeCostID.Text) <> 0 Then
                ItemFilterWhere &= " AND a.TreeCostID=" & OBJ.ToDec(TreeCostID.Text)
            End If
            ItemFilterWhere &= SilaDimensionTags.ProjectCondition("a.ProjectID", ProjectID.Text)
            ItemFilterWhere &= VelratoBranchScope.ReportFilter("a.BranchID", BranchID.Text)
            If OBJ.ToDec(ItemID.Text) <> 0 Then
                CostScopeWhere &= " AND c.ItemID=" & OBJ.ToDec(ItemID.Text)
            End If
            ' Invoice date and settlement date are independent ranges with separate parameter
            ' prefixes, so both can apply at once.
            ItemFilterWhere &= SilaInventoryReportQueryPolicy.DateRange("a.DocumentDate", FromDate.EditValue, ToDate.EditValue, Param, "@ProfitDate")
            ItemFilterWhere &= SilaInventoryReportQueryPolicy.DateRange("a.DocumentDateSadad", FromDateSada.EditValue, ToDateSada.EditValue, Param, "@ProfitSettlementDate")

            ' Going through the category closure view means a parent category also matches items
            ' in any of its descendant categories.
            If _selectedItemCategoryID.HasValue Then
                CostScopeWhere &= " AND EXISTS(SELECT 1 FROM dbo.ViewItemCategoryClosure category_scope " &
                                  "WHERE category_scope.AncestorCategoryID=@SilaCategoryID AND category_scope.DescendantCategoryID=c.ItemCategoryID)"
                Param.Add(New SqlClient.SqlParameter("@SilaCategoryID", SqlDbType.BigInt) With {.Value = _selectedItemCategoryID.Value})
            End If
            ' With no controller the null-conditional yields Nothing, which If treats as False, so
            ' the filter is skipped.
            If _itemFilterController?.SelectedGroupID.HasValue Then
                CostScopeWhere &= " AND c.ItemFilterGroupID=@SilaFilterGroupID"
                Param.Add(New SqlClient.SqlParameter("@SilaFilterGroupID", SqlDbType.BigInt) With {.Value = _itemFilterController.SelectedGroupID.Value})
            End If
            If _itemFilterController?.SelectedClassificationID.HasValue Then
                CostScopeWhere &= " AND c.ItemFilterClassificationID=@SilaFilterClassificationID"
                Param.Add(New SqlClient.SqlParameter("@SilaFilterClassificationID", SqlDbType.BigInt) With {.Value = _itemFilterController.SelectedClassificationID.Value})
            End If

            If OBJ.ToDec(TreeID.Text) <> 0 Then
                ItemFilterWhere &= " AND a.TreeID=" & OBJ.ToDec(TreeID.Text)
            End If

            ' Matches a line whose own store is the chosen one, or a line with no store (null or
            ' 0) on an invoice whose header store is the chosen one.
            If OBJ.ToDec(StoreID.Text) <> 0 Then
                ItemFilterWhere &= " AND (b.StoreID=" & OBJ.ToDec(StoreID.Text) & " OR (ISNULL(b.StoreID,0)=0 AND a.StoreID=" & OBJ.ToDec(StoreID.Text) & "))"
            End If

            ' Index 0 means no filter; later entries map to FatoraType by subtracting one, so
            ' index 2 selects FatoraType 1.
            If FatoraType.SelectedIndex > 0 Then
                ItemFilterWhere &= " AND a.FatoraType=" & OBJ.ToDec(FatoraType.SelectedIndex - 1)
            End If
            If OBJ.ToDec(TreeID_Mandob.Text) <> 0 Then
                ItemFilterWhere &= " AND a.TreeID_Mandob=" & OBJ.ToDec(TreeID_Mandob.Text)
            End If
            If OBJ.ToDec(ShippingComID.Text) <> 0 Then
                ItemFilterWhere &= " AND a.ShippingComID=" & OBJ.ToDec(ShippingComID.Text)
            End If

            ' Blank or whitespace-only boxes add nothing; each filled box adds an equality on its
            ' item column, with Param and a distinct parameter name handed to TextEquals.
            If ItemAlraqmAltejary.Text.Trim <> "" Then CostScopeWhere &= SilaInventoryReportQueryPolicy.TextEquals("c.ItemAlraqmAltejary", ItemAlraqmAltejary.Text, Param, "@ProfitItemAlraqmAltejary")
            If ItemCarName.Text.Trim <> "" Then CostScopeWhere &= SilaInventoryReportQueryPolicy.TextEquals("c.ItemCarName", ItemCarName.Text, Param, "@ProfitItemCarName")
            If ItemCarModel.Text.Trim <> "" Then CostScopeWhere &= SilaInventoryReportQueryPolicy.TextEquals("c.ItemCarModel", ItemCarModel.Text, Param, "@ProfitItemCarModel")
            If ItemGlassType.Text.Trim <> "" Then CostScopeWhere &= SilaInventoryReportQueryPolicy.TextEquals("c.ItemGlassType", ItemGlassType.Text, Param, "@ProfitItemGlassType")
            If ItemGlassColor.Text.Trim <> "" Then CostScopeWhere &= SilaInventoryReportQueryPolicy.TextEquals("c.ItemGlassColor", ItemGlassColor.Text, Param, "@ProfitItemGlassColor")
            If ItemAlmaqas.Text.Trim <> "" Then CostScopeWhere &= SilaInventoryReportQueryPolicy.TextEquals("c.ItemAlmaqas", ItemAlmaqas.Text, Param, "@ProfitItemAlmaqas")
            If ItemStoreName.Text.Trim <> "" Then CostScopeWhere &= SilaInventoryReportQueryPolicy.TextEquals("c.ItemStoreName", ItemStoreName.Text, Param, "@ProfitItemStoreName")

            ' This fragment sits between the joins and the WHERE and supplies the profitLine
            ' columns selected below.
            Dim profitLineAllocation As String = VelratoInvoiceProfitCalculationService.BuildLineAllocationApply("a", "b", "profitLine")
            ' ProfitInvoiceID and ProfitSheetID are projected under fixed names for the
            ' restricted-session pass below. Header and line are both limited to sheets of
            ' DocumentType 1 or 3, and deleted, waiting and hidden rows are excluded.
            Dim tbl = "
SELECT
    ISNULL(b.ItemName, c.ItemName) AS ItemName,
    c.ItemCode AS ItemCode,
    " & SilaItemMasterQueryHelper.CategoryNameExpression("c") & " AS ItemCategory,
    " & SilaItemMasterQueryHelper.FilterGroupNameExpression("c") & " AS ItemFilterGroup,
    " & SilaItemMasterQueryHelper.GroupNameExpression("c") & " AS ItemGroup,
    " & SilaItemMasterQueryHelper.FilterClassificationNameExpression("c") & " AS ItemFilterClassification,
    " & SilaItemMasterQueryHelper.ClassificationNameExpression("c") & " AS ItemAltasnef,

    profitLine.MarginBase AS Alrebah,

    profitLine.SalesBase AS Sar,
    profitLine.CostBase AS KmiaCost,

    (SELECT TOP (1) UnitName
     FROM TblUnity
     WHERE ItemID = b.ItemID AND UnitDefult = 1) AS UnitName,

    profitLine.CommissionBase AS MandobQema,
    profitLine.DiscountBase AS AllocatedDiscountBase,
    profitLine.UnallocatedBase AS ProfitUnallocatedBase,
    a.FatoraID AS ProfitInvoiceID, a.DocumentType AS ProfitSheetID,
    (SELECT CASE WHEN DocumentType=3 THEN N'مرتجع بيع' ELSE N'بيع' END FROM TblSheet WHERE SheetID=a.DocumentType) AS ProfitDocumentTypeName,

    a.*,
    b.*,
    " & SilaItemMasterQueryHelper.ItemCardProjectionWithoutImage(OBJ.SQLconn.ConnectionString, "c") & ",
    d.*

FROM TblFatora a
JOIN TblFatoraHaraka b
    ON a.FatoraID = b.FatoraID
   AND a.DocumentType = b.DocumentType
   AND b.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType IN (1,3))
JOIN TblItem c
    ON b.ItemID = c.ItemID
JOIN TblUnity d
    ON b.UnitID = d.UnitID

" & profitLineAllocation & "
WHERE a.Del <> 1
  AND a.DocumentWait <> 1
  AND ISNULL(b.HideRow,0) <> 1
  AND a.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType IN (1,3)) " & ItemFilterWhere & CostScopeWhere & " ORDER BY a.FatoraID, b.DocumentType;"

            ' A result is applied only if no later version was issued meanwhile and the form has
            ' not been disposed.
            _searchVersion += 1
            Dim localSearchVersion As Integer = _searchVersion
            EnsureReportPresentation()
            ' Taken before the load and committed as the applied filter only after a successful
            ' bind.
            Dim presentationSnapshot As String = _reportFilterPresentation.Snapshot()
            ' Inputs in both filter layouts and the panel stay suspended until Finally disposes
            ' this.
            filterDisposable = SilaReportFilterPresentation.SuspendInputs(ReportFilterLayout, ReportDrawerLayout, PanelControl1)
            ' No cancellation token is used, so a superseded search is dropped by the version
            ' check instead.
            Dim dr = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(tbl, Param, 60, Threading.CancellationToken.None)
            If localSearchVersion <> _searchVersion OrElse IsDisposed Then Exit Try

            ' In a restricted session dr holds only permitted rows; the business loader runs the
            ' identical SQL and parameters to get the full set for comparison.
            Dim isRestrictedSession As Boolean = SilaDocumentClassification.IsRestrictedSession()
            If isRestrictedSession Then
                Dim authorizedPeerDataTable = Await VelratoReadOnlyDataLoader.ExecuteBusinessDataTableAsync(tbl, Param, 60, Threading.CancellationToken.None)
                ' Using disposes the peer table after the comparison, including on the early Exit
                ' Try.
                Using authorizedPeer = authorizedPeerDataTable
                    If localSearchVersion <> _searchVersion OrElse IsDisposed Then Exit Try
                    ' The listed money columns are compared with ItemName as the label column; the
                    ' returned flag decides below where the unallocated difference is written.
                    Dim showsProfitColumns As Boolean = SilaClassifiedStatementRows.AppendHiddenDifference(dr, authorizedPeer, {"Sar", "KmiaCost", "Alrebah", "MandobQema", "AllocatedDiscountBase"}, "ItemName")
                    ' The unallocated base is counted once per invoice key (sheet and invoice ID),
                    ' not once per line. Example: full set has invoices 3:10 at 40 and 3:11 at 15,
                    ' dr shows only 3:10, so the difference is 55 - 40 = 15.
                    If dr.Columns.Contains("ProfitUnallocatedBase") AndAlso dr.Columns.Contains("ProfitSheetID") AndAlso dr.Columns.Contains("ProfitInvoiceID") Then
                        Dim unallocatedDifference = 0D
                        Dim visibleInvoices As New HashSet(Of String)(StringComparer.Ordinal)
                        Dim authorizedInvoices As New HashSet(Of String)(StringComparer.Ordinal)
                        ' First pass adds one amount for each distinct invoice key in the full
                        ' result.
                        For Each authorizedRow As DataRow In authorizedPeer.Rows
                            Dim invoiceKey As String = Convert.ToString(authorizedRow("ProfitSheetID")) & ":" & Convert.ToString(authorizedRow("ProfitInvoiceID"))
                            If visibleInvoices.Add(invoiceKey) Then unallocatedDifference += VelratoInventoryReportFooterModel.ToDecimalSafe(authorizedRow("ProfitUnallocatedBase"))
                        Next
                        For Each visibleRow As DataRow In dr.Rows
                            ' Rows carrying this fixed ItemName label are skipped, so a summary
                            ' row added above contributes no invoice key.
                            If Convert.ToString(visibleRow("ItemName")) = "إجمالي حركات غير معروضة بحسب الصلاحية" Then Continue For
                            Dim invoiceKey As String = Convert.ToString(visibleRow("ProfitSheetID")) & ":" & Convert.ToString(visibleRow("ProfitInvoiceID"))
                            If authorizedInvoices.Add(invoiceKey) Then unallocatedDifference -= VelratoInventoryReportFooterModel.ToDecimalSafe(visibleRow("ProfitUnallocatedBase"))
                        Next
                        ' A zero difference changes nothing.
                        If unallocatedDifference <> 0 Then
                            If showsProfitColumns Then
                                ' Written into the last row of dr, converted to that column's type
                                ' with invariant culture so a non-decimal column still accepts it.
                                dr.Rows(dr.Rows.Count - 1)("ProfitUnallocatedBase") = Convert.ChangeType(unallocatedDifference, dr.Columns("ProfitUnallocatedBase").DataType, Globalization.CultureInfo.InvariantCulture)
                            Else
                                ' Otherwise a separate row holding only the unallocated amount is
                                ' appended.
                                SilaClassifiedStatementRows.AppendAnonymousRow(dr, New Dictionary(Of String, Decimal) From {{"ProfitUnallocatedBase", unallocatedDifference}}, "ItemName")
                            End If
                        End If
                    End If
                End Using
            End If

            ' Loaded values stay in locals until the last staleness check, so a discarded search
            ' leaves the form's previous expense fields untouched.
            Dim loadedPeriodExpenses As Decimal = 0D
            Dim hasLoadedPeriodExpenses As Boolean = False
            Dim currentUserNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            ' With a StoreID above zero and ChangeStore at zero, expenses are not queried and are
            ' flagged unavailable; otherwise they are loaded and flagged available.
            Dim canResolveProfitExpenses As Boolean = ProfitSecurityNumber("StoreID") > 0 AndAlso ProfitSecurityNumber("ChangeStore") = 0
            Dim periodExpensesUnavailable As Boolean = canResolveProfitExpenses
            If Not canResolveProfitExpenses Then
                Dim expenseParameters As New List(Of SqlClient.SqlParameter)
                ' Uses its own parameter list and the journal header's DocumentDate, independent
                ' of the report query.
                Dim expenseFilter As String = SilaInventoryReportQueryPolicy.DateRange("b.DocumentDate", FromDate.EditValue, ToDate.EditValue, expenseParameters, "@ExpenseDate")
                If OBJ.ToDec(TreeCostID.Text) <> 0 Then
                    expenseFilter &= " AND a.TreeCostID=" & CLng(OBJ.ToDec(TreeCostID.Text))
                End If
                ' The chosen cost centre and the security one may both be appended; if they
                ' differ, no journal line matches.
                If ProfitSecurityNumber("TreeCostID") > 0 Then
                    expenseFilter &= " AND a.TreeCostID=" & ProfitSecurityNumber("TreeCostID")
                End If
                expenseFilter &= SilaDimensionTags.ProjectCondition("a.ProjectID", ProjectID.Text)
                expenseFilter &= VelratoBranchScope.ReportFilter("a.BranchID", BranchID.Text)
                ' Lines are limited to the saving user only when a user number is known and the
                ' BarMojmalDakhl data scope is not All.
                If currentUserNumber <> 0 AndAlso SilaPermissionEvaluator.EvaluateLegacyPermission("BarMojmalDakhl", False).DataScope <> SilaPermissionDataScope.All Then expenseFilter &= " AND a.SaveUser=" & currentUserNumber
                Dim salesTargetsTree As Long = CLng(OBJ.ToDec(TreeDr("TreeID_MandobMasrof")))
                Dim transferTargetsTree As Long = CLng(OBJ.ToDec(TreeDr("TreeID_AlKhasmAlMasmoh")))
                ' The recursive CTE starts at this root and follows TreeParentID down, so postings
                ' to any sub-account are included.
                expenseParameters.Add(New SqlClient.SqlParameter("@ExpenseRoot", SqlDbType.BigInt) With {.Value = CLng(OBJ.ToDec(TreeDr("TreeID_Masrof")))})
                ' Each line contributes ma minus da; deleted and waiting lines are dropped, and
                ' the exclusion fragment receives the two TreeDr accounts read above.
                Dim expensesSql As String = "WITH ExpenseAccounts AS (SELECT TreeID FROM TblTree WHERE TreeID=@ExpenseRoot UNION ALL SELECT child.TreeID FROM TblTree child JOIN ExpenseAccounts parent ON child.TreeParentID=parent.TreeID) SELECT SUM(ISNULL(a.ma,0)-ISNULL(a.da,0)) FROM TblQaid a JOIN TblQaidNo b ON a.QaidID=b.QaidID WHERE a.TreeID IN (SELECT TreeID FROM ExpenseAccounts) AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(a.Del,0)<>1" & expenseFilter & VelratoInvoiceProfitCalculationService.BuildPeriodExpenseExclusion("a", salesTargetsTree, transferTargetsTree)
                ' Same loader choice as the report: the business loader in a restricted session,
                ' the ordinary one otherwise.
                Dim expensesDataTable = Await If(isRestrictedSession, VelratoReadOnlyDataLoader.ExecuteBusinessDataTableAsync(expensesSql, expenseParameters, 60, Threading.CancellationToken.None), VelratoReadOnlyDataLoader.ExecuteDataTableAsync(expensesSql, expenseParameters, 60, Threading.CancellationToken.None))
                ' No row yields 0; otherwise the first column goes through OBJ.ToDec.
                loadedPeriodExpenses = If(expensesDataTable.Rows.Count = 0, 0D, OBJ.ToDec(expensesDataTable.Rows(0)(0)))
                hasLoadedPeriodExpenses = True
                If localSearchVersion <> _searchVersion OrElse IsDisposed Then Exit Try
            End If

            ' Reached only while this search is still current, so expense state and grid are
            ' updated together.
            _periodExpenses = loadedPeriodExpenses
            _hasPeriodExpenses = hasLoadedPeriodExpenses
            _periodExpensesUnavailable = periodExpensesUnavailable
            BindReportGrid(dr)
            ' Committed after binding, so a failed or stale search keeps the previous applied
            ' filter title.
            _appliedReportFilterTitle = presentationSnapshot
            _reportFilterPresentation.CommitApplied(presentationSnapshot)
            BtnPrint.Select()
            ' Logs the view to user history with the form caption and the current time.
            SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Me.Text & " ]  عند الساعة: " & Now & " ")

        Catch ex As Exception
            ' Any exception from building, running or binding is shown with its message and this
            ' method's source tag.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطـأ في جلب الحركـة.", ex, "FrmMojmalDakhl.BtnSearch_Click", Me,
                                                       "خطـأ في جلب الحركـة" & vbCrLf & ex.Message, MessageBoxIcon.Error, "")
        Finally
            ' Runs on every path, re-enabling inputs and clearing the running flag so the next
            ' click can search.
            If filterDisposable IsNot Nothing Then filterDisposable.Dispose()
            _reportQueryRunning = False
        End Try
    End Sub

End Class
