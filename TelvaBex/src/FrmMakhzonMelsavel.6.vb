' Builds and runs the stock-balance report query from the form's filter controls, then binds the
' result to the grid. The query is assembled from parameterized fragments and runs asynchronously.
' It reads per-store balances from TblStoreItem, or per-expiry-date balances from TblSlahiaDate
' when an expiry range is entered. Rows that fail the chosen balance condition are then removed,
' the grid is bound and the value total is computed. Overlapping runs are blocked by
' _reportQueryRunning, and _searchVersion lets results that arrive after a newer search be
' dropped. The cost-repair button calls the search again after a successful repair.
Imports ZaldaTor.Core.SilaLinq
Imports System.Data.SqlClient
Imports System.Linq
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports TelvaBex.SilaEmbeddedItemImagesGridController.ObjClass
Partial Public Class FrmMakhzonMelsavel
    Inherits XtraForm
#Region "Search Logic Region"
    ''' <summary>
    ''' Runs the whole search; the busy flag, suspended inputs and stale-result check together keep
    ''' one query's results from being mixed with another's or bound to a closed form.
    ''' </summary>
    Private Async Sub BtnSearch_Click(sender As Object, e As EventArgs) Handles BtnSearch.Click
        ' Re-entry guard: a click that arrives while a query is still awaited is ignored instead
        ' of starting a second query.
        If _reportQueryRunning Then
            Return
        End If

        _reportQueryRunning = True
        Dim inputSuspension As IDisposable = Nothing
        Try
            ' Exit Sub here sits inside the Try, so the Finally block still clears
            ' _reportQueryRunning.
            If SkipEvent = True Then Exit Sub
            UpdateBalanceThresholdState()
            Dim balanceThreshold As Decimal = 0D
            ' If the threshold text cannot be read, the search stops before any query is built.
            If Not TryReadBalanceThreshold(balanceThreshold, True) Then
                Exit Sub
            End If
            ' Read before the await, so later edits to the combo do not change how this run's rows
            ' are filtered.
            Dim selectedBalanceIndex As Integer = CmbItemMelsavel.SelectedIndex
            Dim strfilter As String = ""
            Dim parameters As New List(Of SqlParameter)
            ' Matching through the closure view keeps items in the selected category and in every
            ' descendant category the view lists for it.
            If _selectedItemCategoryID.HasValue Then
                strfilter &= " AND EXISTS(SELECT 1 FROM dbo.ViewItemCategoryClosure category_scope WHERE category_scope.AncestorCategoryID=@SilaCategoryID AND category_scope.DescendantCategoryID=a.ItemCategoryID)"
                parameters.Add(New SqlParameter("@SilaCategoryID", SqlDbType.BigInt) With {.Value = _selectedItemCategoryID.Value})
            End If
            ' With no controller, the null-conditional gives Nothing, and comparing Nothing = True
            ' is not True, so this filter is skipped.
            If _itemFilterController?.SelectedGroupID.HasValue = True Then
                strfilter &= " AND a.ItemFilterGroupID=@SilaFilterGroupID"
                parameters.Add(New SqlParameter("@SilaFilterGroupID", SqlDbType.BigInt) With {.Value = _itemFilterController.SelectedGroupID.Value})
            End If
            If _itemFilterController?.SelectedClassificationID.HasValue = True Then
                strfilter &= " AND a.ItemFilterClassificationID=@SilaFilterClassificationID"
                parameters.Add(New SqlParameter("@SilaFilterClassificationID", SqlDbType.BigInt) With {.Value = _itemFilterController.SelectedClassificationID.Value})
            End If

            ' Blank boxes add no condition; each filled box goes through TextEquals with its own
            ' parameter name, so the names in the shared list do not collide.
            If ItemAlraqmAltejary.Text.Trim <> "" Then strfilter &= SilaInventoryReportQueryPolicy.TextEquals("a.ItemAlraqmAltejary", ItemAlraqmAltejary.Text, parameters, "@BalanceItemAlraqmAltejary")
            If ItemCarName.Text.Trim <> "" Then strfilter &= SilaInventoryReportQueryPolicy.TextEquals("a.ItemCarName", ItemCarName.Text, parameters, "@BalanceItemCarName")
            If ItemCarModel.Text.Trim <> "" Then strfilter &= SilaInventoryReportQueryPolicy.TextEquals("a.ItemCarModel", ItemCarModel.Text, parameters, "@BalanceItemCarModel")
            If ItemGlassType.Text.Trim <> "" Then strfilter &= SilaInventoryReportQueryPolicy.TextEquals("a.ItemGlassType", ItemGlassType.Text, parameters, "@BalanceItemGlassType")
            If ItemGlassColor.Text.Trim <> "" Then strfilter &= SilaInventoryReportQueryPolicy.TextEquals("a.ItemGlassColor", ItemGlassColor.Text, parameters, "@BalanceItemGlassColor")
            If ItemAlmaqas.Text.Trim <> "" Then strfilter &= SilaInventoryReportQueryPolicy.TextEquals("a.ItemAlmaqas", ItemAlmaqas.Text, parameters, "@BalanceItemAlmaqas")
            If ItemStoreName.Text.Trim <> "" Then strfilter &= SilaInventoryReportQueryPolicy.TextEquals("a.ItemStoreName", ItemStoreName.Text, parameters, "@BalanceItemStoreName")
            ' Item types 1 and 4 are excluded from every run, whatever the other filters are.
            strfilter &= " AND ItemType<>1 AND ItemType<>4"
            strfilter &= SilaItemMasterQueryHelper.StandardItemFilter(OBJ.SQLconn.ConnectionString, "a")
            If CarIDNo.Text.Trim <> "" Then strfilter &= SilaInventoryReportQueryPolicy.TextEquals("a.CarIDNo", CarIDNo.Text, parameters, "@BalanceCarIDNo")
            If CarMeter.Text.Trim <> "" Then strfilter &= SilaInventoryReportQueryPolicy.TextEquals("a.CarMeter", CarMeter.Text, parameters, "@BalanceCarMeter")
            If CarMoreInfo.Text.Trim <> "" Then strfilter &= SilaInventoryReportQueryPolicy.TextEquals("a.CarMoreInfo", CarMoreInfo.Text, parameters, "@BalanceCarMoreInfo")
            If CarColor.Text.Trim <> "" Then strfilter &= SilaInventoryReportQueryPolicy.TextEquals("a.CarColor", CarColor.Text, parameters, "@BalanceCarColor")
            If CarCountry.Text.Trim <> "" Then strfilter &= SilaInventoryReportQueryPolicy.TextEquals("a.CarCountry", CarCountry.Text, parameters, "@BalanceCarCountry")
            ' A month is appended to the year text, so an entry of 2015 is compared as 2015-01.
            If CarYearMade.Text.Trim <> "" Then strfilter &= SilaInventoryReportQueryPolicy.TextEquals("a.CarYearMade", CarYearMade.Text.Trim & "-01", parameters, "@BalanceCarYearMade")
            ' The three-state check boxes map as follows: Checked requires 1, Indeterminate
            ' requires 0, and Unchecked adds no condition.
            Select Case CarStore.CheckState
                Case CheckState.Checked : strfilter &= " AND CarStore=1"
                Case CheckState.Indeterminate : strfilter &= " AND CarStore=0"
            End Select

            Select Case CarHajez.CheckState
                Case CheckState.Checked : strfilter &= " AND CarHajez=1"
                Case CheckState.Indeterminate : strfilter &= " AND CarHajez=0"
            End Select

            Select Case CarSale.CheckState
                Case CheckState.Checked : strfilter &= " AND CarSale=1"
                Case CheckState.Indeterminate : strfilter &= " AND CarSale=0"
            End Select

            ' Needs a positive store id that still exists in TblStore, plus the locked-store
            ' condition from the policy. The same fragment is reused inside the correlated
            ' subqueries below.
            Dim StoreFilter As String = " AND b.StoreID>0 AND EXISTS(SELECT 1 FROM dbo.TblStore validReportStore WHERE validReportStore.StoreID=b.StoreID)" & SilaInventoryReportQueryPolicy.LockedStoreFilter("b.StoreID")
            ' A nonzero store choice narrows the rows to that store; the value is inlined as the
            ' number that ToDec returns.
            If OBJ.ToDec(StoreID.Text, Nothing) <> 0 Then StoreFilter &= " AND b.StoreID=" & OBJ.ToDec(StoreID.Text, Nothing)

            Dim SlahiaDateItem As String = ""
            Dim GhyrMot7aq2 As String = ""
            Dim FilterDate As String = ""
            ' Setting either bound switches to expiry mode. Balances then come from TblSlahiaDate
            ' for the matching item, store and expiry date, and the date range is also applied
            ' inside each subquery.
            If FromSlahiaDate.EditValue IsNot Nothing OrElse ToSlahiaDate.EditValue IsNot Nothing Then
                FilterDate = SilaInventoryReportQueryPolicy.DateRange("b.SlahiaDate", FromSlahiaDate.EditValue, ToSlahiaDate.EditValue, parameters, "@BalanceExpiry")
                ' SubQ is placed in the select list several times, once for the balance, once for
                ' the shortfall and once for the value, so every use computes the same per-row
                ' balance.
                Dim SubQ As String = "(SELECT SUM(SlahiaMelsavel) FROM TblSlahiaDate WHERE ItemID=a.ItemID " & StoreFilter & FilterDate & " AND SlahiaDate=b.SlahiaDate AND StoreID=b.StoreID )"
                SlahiaDateItem &= SubQ & " AS ItemMelsavel, "
                ' Shortfall against the minimum, e.g. ItemMelsavelLow 10 and balance 4 give 6. A
                ' balance above the minimum gives a negative value.
                SlahiaDateItem &= "( ItemMelsavelLow - " & SubQ & ") AS KmiaMatloba, "
                ' Reserved quantity is the sum of Kmia on invoice lines for the same item, store
                ' and expiry date, counting sheets of document type 1 with FatoraType 2 that are
                ' neither waiting nor deleted. ISNULL turns 'no lines' into zero rather than NULL.
                Dim tmpbak As String = "(SELECT ISNULL(SUM(Kmia), '0.000') FROM TblFatoraHaraka y JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType) JOIN TblSheet s ON y.DocumentType=s.SheetID  WHERE y.ItemID=a.ItemID AND y.StoreID=b.StoreID AND y.SlahiaDate=b.SlahiaDate " & StoreFilter & FilterDate & " AND s.DocumentType=1 AND z.FatoraType=2 AND z.DocumentWait<>1 AND z.Del<>1) AS StoreMelsavelHajez, "
                GhyrMot7aq2 = GhyrMot7aq2 & tmpbak
                ' ReportType chooses the value basis. Index 0 uses ItemCost, and 1 to 3 use one of
                ' the three price columns times CurrSarf. For example, ItemSar 5, CurrSarf 2 and a
                ' balance of 3 give ItemQema 30. Any other index adds no ItemQema column.
                If ReportType.SelectedIndex = 0 Then
                    SlahiaDateItem &= "(SELECT CONVERT(MONEY, (ItemCost*" & SubQ & "))) AS ItemQema, "
                ElseIf ReportType.SelectedIndex = 1 Then
                    SlahiaDateItem &= "(SELECT CONVERT(MONEY, ((ItemSar*d.CurrSarf)*" & SubQ & "))) AS ItemQema, "
                ElseIf ReportType.SelectedIndex = 2 Then
                    SlahiaDateItem &= "(SELECT CONVERT(MONEY, ((ItemSarJ*d.CurrSarf)*" & SubQ & "))) AS ItemQema, "
                ElseIf ReportType.SelectedIndex = 3 Then
                    SlahiaDateItem &= "(SELECT CONVERT(MONEY, ((ItemSarJJ*d.CurrSarf)*" & SubQ & "))) AS ItemQema, "
                End If
            Else
                ' Without dates, the balance is the store balance in TblStoreItem for the row's
                ' store.
                Dim SubQ As String = "(SELECT SUM(StoreMelsavel) FROM TblStoreItem WHERE ItemID=a.ItemID " & StoreFilter & " AND StoreID=b.StoreID)"
                SlahiaDateItem &= SubQ & " AS ItemMelsavel, "
                SlahiaDateItem &= "( ItemMelsavelLow - " & SubQ & ") AS KmiaMatloba, "
                ' Same reserved-quantity rule as the expiry branch, but summed across all expiry
                ' dates of the item in that store.
                Dim tmpbak As String = "(SELECT ISNULL(SUM(Kmia), '0.000') FROM TblFatoraHaraka y JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType) JOIN TblSheet s ON y.DocumentType=s.SheetID  WHERE ItemID=a.ItemID AND y.StoreID=b.StoreID  " & StoreFilter & " AND s.DocumentType=1 AND z.FatoraType=2 AND z.DocumentWait<>1 AND z.Del<>1) AS StoreMelsavelHajez, "
                GhyrMot7aq2 = GhyrMot7aq2 & tmpbak
                If ReportType.SelectedIndex = 0 Then
                    SlahiaDateItem &= "(SELECT CONVERT(MONEY, (ItemCost*" & SubQ & "))) AS ItemQema, "
                ElseIf ReportType.SelectedIndex = 1 Then
                    SlahiaDateItem &= "(SELECT CONVERT(MONEY, ((ItemSar*d.CurrSarf)*" & SubQ & "))) AS ItemQema, "
                ElseIf ReportType.SelectedIndex = 2 Then
                    SlahiaDateItem &= "(SELECT CONVERT(MONEY, ((ItemSarJ*d.CurrSarf)*" & SubQ & "))) AS ItemQema, "
                ElseIf ReportType.SelectedIndex = 3 Then
                    SlahiaDateItem &= "(SELECT CONVERT(MONEY, ((ItemSarJJ*d.CurrSarf)*" & SubQ & "))) AS ItemQema, "
                End If
            End If

            ' With no report type selected, the else branch clears the grid and the total without
            ' querying.
            If ReportType.SelectedIndex >= 0 Then
                ' Puts the three price columns into the select list already multiplied by the
                ' currency's CurrSarf, so the grid shows prices converted by that rate.
                Dim Hold As String = " (a.ItemSar * CONVERT(decimal(28,6), d.CurrSarf)) AS ItemSar ,(a.ItemSarJ * CONVERT(decimal(28,6), d.CurrSarf))" & " AS ItemSarJ ,(a.ItemSarJJ * CONVERT(decimal(28,6), d.CurrSarf)) AS ItemSarJJ, "
                SlahiaDateItem = SlahiaDateItem & Hold

                Dim DT As New DataTable

                ' Each run takes a new version number, which is compared again after the await.
                _searchVersion += 1
                Dim requestVersion As Integer = _searchVersion
                EnsureReportPresentation()
                ' The filter title is captured before the query and committed only after the rows
                ' are bound, so a failed or discarded run leaves the earlier applied title in
                ' place.
                Dim filterTitle As String = _reportFilterPresentation.Snapshot()
                ' Filter inputs stay suspended until the Finally block disposes this handle.
                inputSuspension = SilaReportFilterPresentation.SuspendInputs(New Control() {ReportFilterLayout, ReportDrawerLayout, PanelControl1})
                Dim CommandText As String = " d.CurrName AS ItemCurrName, " &
                                            "a.ItemCode AS ItemCode, " &
                                            SilaItemMasterQueryHelper.CategoryNameExpression("a") & " AS ItemCategory, " &
                                            SilaItemMasterQueryHelper.FilterGroupNameExpression("a") & " AS ItemFilterGroup, " &
                                            SilaItemMasterQueryHelper.GroupNameExpression("a") & " AS ItemGroup, " &
                                            SilaItemMasterQueryHelper.FilterClassificationNameExpression("a") & " AS ItemFilterClassification, " &
                                            SilaItemMasterQueryHelper.ClassificationNameExpression("a") & " AS ItemAltasnef, " &
                                            "(SELECT StoreName FROM TblStore WHERE StoreID=b.StoreID) AS StoreName, " &
                                            "(SELECT UnitName FROM TblUnity WHERE ItemID=a.ItemID AND UnitDefult=1) AS DefultUnitName, " &
                                            "FORMAT(CONVERT(DATE, CarYearMade), 'yyyy-MM') AS CarYearMade, " &
                                            SilaItemMasterQueryHelper.ItemCardProjectionWithoutImage(OBJ.SQLconn.ConnectionString, "a") & ", " &
                                            "b.*, " &
                                            "d.*, " &
                                            "(CarStoreName + ' | ' + CONVERT(nvarchar, CarStoreDate)) AS CarStoreInfo, " &
                                            "(CarHajezName + ' | ' + CONVERT(nvarchar, CarHajezDate)) AS CarHajezInfo, " &
                                            "(CarSaleName + ' | ' + CONVERT(nvarchar, CarSaleDate)) AS CarSaleInfo"
                ' Last purchase cost is the newest line, by document date and then IDNumber, from
                ' a document-type-2 sheet with positive KmiaShra in the same store and item,
                ' skipping waiting and deleted documents.
                If _showStorePurchaseCost Then
                    CommandText &= ", (SELECT TOP(1) lp.ItemCost FROM TblFatoraHaraka lp JOIN TblFatora lf ON lf.FatoraID=lp.FatoraID AND lf.DocumentType=lp.DocumentType JOIN TblSheet ls ON ls.SheetID=lp.DocumentType WHERE lp.ItemID=a.ItemID AND lp.StoreID=b.StoreID AND ls.DocumentType=2 AND ISNULL(lp.KmiaShra,0)>0 AND ISNULL(lf.DocumentWait,0)<>1 AND ISNULL(lf.Del,0)<>1 ORDER BY lf.DocumentDate DESC, lp.IDNumber DESC) AS LastStorePurchaseCost"
                End If
                If FromSlahiaDate.EditValue Is Nothing AndAlso ToSlahiaDate.EditValue Is Nothing Then
                    ' ROW_NUMBER gives the rows a running IDNumber. The computed columns come
                    ' first, then b.* and d.*, so the row data exposes both the table columns and
                    ' the derived ones.
                    Dim CurrItemDT As DataTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync("SELECT ROW_NUMBER() OVER (order by IDNumber) AS IDNumber, " & SlahiaDateItem & GhyrMot7aq2 & CommandText &
                                                                                        " FROM TblItem a JOIN TblStoreItem b ON  a.ItemId=b.ItemID LEFT JOIN TblCurrency d ON a.ItemCurrID = d.CurrID WHERE a.Del<>1 " &
                                                                                        StoreFilter & strfilter & " ORDER BY a.ItemID", parameters, 60, Nothing)
                    DT = CurrItemDT
                    ' The expiry-date column is hidden in store mode because TblStoreItem rows
                    ' carry no single expiry date.
                    DirectCast(GridView1.Columns.ColumnByName(colSlahiaDate.Name), GridColumn).Visible = False
                Else
                    Dim CurrItemDT As DataTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync("SELECT ROW_NUMBER() OVER (order by IDNumber) AS IDNumber,  " & SlahiaDateItem & GhyrMot7aq2 & CommandText &
                                                                                        " FROM TblItem a JOIN TblSlahiaDate b ON a.ItemID=b.ItemID LEFT JOIN TblCurrency d " &
                                                                                        "ON a.ItemCurrID = d.CurrID WHERE a.Del<>1 " & FilterDate & StoreFilter &
                                                                                        strfilter & " ORDER BY a.ItemID", parameters, 60, Nothing)
                    DT = CurrItemDT
                    ' Once the expiry column is shown, ApplyOrder puts it back into the planned
                    ' column order.
                    DirectCast(GridView1.Columns.ColumnByName(colSlahiaDate.Name), GridColumn).Visible = True
                    ColumnPlan().ApplyOrder()
                End If
                ' If a newer search started or the form closed during the await, these rows are
                ' discarded without touching the grid.
                If requestVersion <> _searchVersion OrElse IsDisposed Then
                    Return
                End If

                ' Rows failing the balance choice are only marked Deleted here and dropped by
                ' AcceptChanges, so both the grid and the value total cover just the rows kept.
                ' Each row is tested against its own ItemMelsavelLow.
                For index = DT.Rows.Count - 1 To 0 Step -1
                    Dim row = DT.Rows(index)
                    Dim balanceValue = VelratoInventoryReportFooterModel.ToDecimalSafe(row("ItemMelsavel"))
                    Dim lowValue = VelratoInventoryReportFooterModel.ToDecimalSafe(row("ItemMelsavelLow"))
                    If Not SilaInventoryReportQueryPolicy.MatchesBalance(balanceValue, selectedBalanceIndex, balanceThreshold, lowValue) Then row.Delete()
                Next
                DT.AcceptChanges()

                BindReportGrid(DT)
                ' The total skips NULL values, for example from a missing currency or a NULL
                ' balance, and is formatted with three decimals.
                SumItemQema = OBJ.ToDec(DT.AsEnumerable().Where(Function(r) r("ItemQema") IsNot Nothing AndAlso Not IsDBNull(r("ItemQema"))).Sum(Function(x) Convert.ToDecimal(x("ItemQema"))), "n3")
                _appliedReportFilterTitle = filterTitle
                _reportFilterPresentation.CommitApplied(filterTitle)
            Else
                SumItemQema = 0 : BindReportGrid(Nothing)
            End If
            ' When the value column is hidden, the total is shown as zero, so the footer does not
            ' reveal a value the grid hides.
            If GridView1.Columns.ColumnByName(colItemQema.Name).Visible = False Then SumItemQema = OBJ.ToDec(0, "n3")
            ' After a search, focus moves to the print button.
            BtnPrint.Select()
            ' Records that the report was viewed, with the form caption and the current time.
            SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
        Catch ex As Exception
            ' Any failure, in building the query, in the database or in binding, shows the error
            ' dialog. The Finally block below still restores the inputs and clears the busy flag.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطـأ في جلب البيانات.", ex, "FrmMakhzonMelsavel.BtnSearch_Click", Me, "خطـأ في جلب البيانات" & vbCrLf & ex.Message, MessageBoxIcon.Error, "")
        Finally
            ' Releases the input suspension only if it was taken; early exits before the query
            ' leave it as Nothing.
            If inputSuspension IsNot Nothing Then inputSuspension.Dispose()
            _reportQueryRunning = False
        End Try
    End Sub

    ''' <summary>
    ''' Runs the item-cost repair, then refreshes the report so the values reflect the repaired
    ''' costs.
    ''' </summary>
    Private Async Sub BtnRefreshItemCost_Click(sender As Object, e As EventArgs) Handles BtnRefreshItemCost.Click
        ' Disabling the button for the whole repair makes a second click a no-op until the repair
        ' finishes.
        If Not BtnRefreshItemCost.Enabled Then Return
        BtnRefreshItemCost.Enabled = False
        Try
            ' The search reruns only when the repair reports True; the handler does not use the
            ' Nothing sender and arguments.
            If Await FrmItem.RunItemCostRepairAsync(Me) Then BtnSearch_Click(Nothing, Nothing)
        Finally
            ' The button is re-enabled even after a failed repair, unless the form was closed
            ' while awaiting.
            If Not IsDisposed Then BtnRefreshItemCost.Enabled = True
        End Try
    End Sub

#End Region

End Class
