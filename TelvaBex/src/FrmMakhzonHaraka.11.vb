' Builds and shows a per-item sales report for three buttons: items ordered by net sold quantity,
' descending or ascending, and items with no matching sales movement, valued at cost. The single
' click handler first checks permissions and snapshots the connection, user and authorization
' scope. It then builds three filter strings from the form inputs: WhereCond for the outer
' movement aliases a/b/c/s, WhereCond23 for the correlated subquery aliases y/z, and ItemCond for
' TblItem alias a. It runs the query on a worker thread and re-checks the snapshot and permissions
' before rendering RptItemSale in FrmReport. _reportQueryRunning blocks re-entry and is cleared in
' Finally, together with the filter input suspension.
Imports DevExpress.XtraEditors

Partial Public Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' One handler serves all three buttons. Which button is the sender decides the ORDER BY clause
    ''' and the query shape.
    ''' </summary>
    Private Async Sub BtnTopItemSale_Click(sender As Object, e As EventArgs) Handles BtnBottomItemSale.Click, BtnTopItemSale.Click, ItemNotSale.Click
        ' Ignores clicks while a previous report query is still awaiting, so two queries never
        ' overlap or share the flag.
        If _reportQueryRunning Then Return
        ' The amounts permission is checked before any state is touched, so a refusal leaves the
        ' busy flag and inputs unchanged.
        If Not SilaInventoryReportQueryPolicy.CanViewAmounts() Then
            XtraMessageBox.Show("ليست لديك صلاحية عرض القيم المالية لهذا التقرير.", "صلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim activeButton = TryCast(sender, DevExpress.XtraEditors.SimpleButton)
        If activeButton Is Nothing Then Return
        ' The not-sold branch multiplies quantities by ItemCost, so it also needs the cost
        ' permission. The sale-ranking branches only need amounts.
        If activeButton Is ItemNotSale AndAlso Not SilaInventoryReportQueryPolicy.CanViewCosts() Then
            XtraMessageBox.Show("ليست لديك صلاحية عرض قيمة المخزون بالتكلفة.", "صلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Connection string, number format, user id and authorization scope are captured before
        ' the await. The check before rendering compares them with current values to detect
        ' changes made while the query ran.
        Dim sqlConnectionString As String = OBJ.SQLconn.ConnectionString
        Dim numberFormatSnapshot = VelratoNumberFormat.Capture(sqlConnectionString)
        Dim signedUserId As Long = CLng(OBJ.ToDec(User))
        Dim authorization = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
        ' The flag is set before refreshing the command so the refresh sees the busy state.
        ' Finally resets both in the same order.
        _reportQueryRunning = True
        RefreshManufacturingDemandCommand()
        Dim filterSuspension As IDisposable = Nothing
        ' The button tooltip becomes the report title, the viewer title and the user-history text.
        Dim reportTitle = activeButton.ToolTip
        ' Stays empty for ItemNotSale, whose query has no ORDER BY. SoldKmia is a select-list
        ' alias, which SQL Server accepts in ORDER BY.
        Dim OrderBy As String = ""

        If activeButton.Name = BtnTopItemSale.Name Then
            OrderBy = " ORDER BY SoldKmia DESC "

        ElseIf activeButton.Name = BtnBottomItemSale.Name Then
            OrderBy = " ORDER BY SoldKmia ASC "
        End If

        Try
            ' Read inside Try so that a failure here goes to the error dialog and still runs
            ' Finally.
            Dim documentType As Integer? = ReadSelectedDocumentType()

            ' Every condition appended below starts with " AND ", so each string can follow an
            ' existing WHERE predicate directly.
            Dim WhereCond As String = ""
            Dim WhereCond23 As String = ""
            Dim ItemCond As String = ""
            Dim paramList As New List(Of SqlClient.SqlParameter)

            WhereCond += SilaItemMasterQueryHelper.StandardItemIdFilter(OBJ.SQLconn.ConnectionString, "a.ItemID")
            WhereCond23 += SilaItemMasterQueryHelper.StandardItemIdFilter(OBJ.SQLconn.ConnectionString, "y.ItemID")
            ItemCond += SilaItemMasterQueryHelper.StandardItemFilter(OBJ.SQLconn.ConnectionString, "a")

            WhereCond += SilaInventoryReportQueryPolicy.MovementAccessFilter("b", "a")
            WhereCond23 += SilaInventoryReportQueryPolicy.MovementAccessFilter("z", "y")

            ' The paid-date range is added to both strings with different parameter names. Both
            ' strings share one paramList, and a reused name would collide.
            WhereCond += SilaInventoryReportQueryPolicy.DateRange("b.DocumentDateSadad", FromDateSada.EditValue, ToDateSada.EditValue, paramList, "@SalePaidDate")
            WhereCond23 += SilaInventoryReportQueryPolicy.DateRange("z.DocumentDateSadad", FromDateSada.EditValue, ToDateSada.EditValue, paramList, "@SaleRelatedPaidDate")

            ' A specific sheet id takes precedence over the document-type selection. Movement
            ' DocumentType holds a sheet id (the outer join uses s.SheetID), so the type filter
            ' goes through TblSheet: directly via s in the outer query, and via an IN lookup in
            ' the subquery.
            If OBJ.ToDec(SheetID.Text) > 0 Then
                WhereCond += " AND a.DocumentType=" & OBJ.ToDec(SheetID.Text)
                WhereCond23 += " AND y.DocumentType=" & OBJ.ToDec(SheetID.Text)
            ElseIf documentType.HasValue Then
                WhereCond += " AND s.DocumentType=" & documentType.Value
                WhereCond23 += " AND y.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=" & documentType.Value & ")"
            End If

            If OBJ.ToDec(TreeCostID.Text) <> 0 Then
                WhereCond += " AND a.TreeCostID=" & OBJ.ToDec(TreeCostID.Text)
                WhereCond23 += " AND y.TreeCostID=" & OBJ.ToDec(TreeCostID.Text)
            End If

            WhereCond += SilaDimensionTags.ProjectCondition("b.ProjectID", ProjectID.Text)
            WhereCond += VelratoBranchScope.ReportFilter("b.BranchID", BranchID.Text)
            WhereCond23 += SilaDimensionTags.ProjectCondition("z.ProjectID", ProjectID.Text)
            WhereCond23 += VelratoBranchScope.ReportFilter("z.BranchID", BranchID.Text)

            ' ItemCond uses an unqualified ItemID because it is appended to a query with TblItem
            ' as its only table.
            If OBJ.ToDec(ItemID.Text) <> 0 Then
                WhereCond += " AND a.ItemID=" & OBJ.ToDec(ItemID.Text)
                WhereCond23 += " AND y.ItemID=" & OBJ.ToDec(ItemID.Text)
                ItemCond += " AND ItemID=" & OBJ.ToDec(ItemID.Text)
            End If

            If OBJ.ToDec(TreeID.Text) <> 0 Then
                WhereCond += " AND b.TreeID=" & OBJ.ToDec(TreeID.Text)
                WhereCond23 += " AND z.TreeID=" & OBJ.ToDec(TreeID.Text)
            End If

            ' The category filter uses the closure view, so an item in any descendant of the
            ' selected category matches. One parameter serves all three conditions and is added
            ' once.
            If _selectedItemCategoryID.HasValue Then
                WhereCond &= " AND EXISTS(SELECT 1 FROM dbo.ViewItemCategoryClosure category_scope WHERE category_scope.AncestorCategoryID=@SilaItemSaleCategoryID AND category_scope.DescendantCategoryID=c.ItemCategoryID)"
                WhereCond23 &= " AND y.ItemID IN (SELECT scoped_item.ItemID FROM TblItem scoped_item INNER JOIN dbo.ViewItemCategoryClosure category_scope ON category_scope.DescendantCategoryID=scoped_item.ItemCategoryID WHERE category_scope.AncestorCategoryID=@SilaItemSaleCategoryID)"
                ItemCond &= " AND EXISTS(SELECT 1 FROM dbo.ViewItemCategoryClosure category_scope WHERE category_scope.AncestorCategoryID=@SilaItemSaleCategoryID AND category_scope.DescendantCategoryID=a.ItemCategoryID)"
                paramList.Add(New SqlClient.SqlParameter("@SilaItemSaleCategoryID", SqlDbType.BigInt) With {.Value = _selectedItemCategoryID.Value})
            End If
            ' Group and classification filters use TblItem columns. Outer query alias c and
            ' ItemCond alias a reference them directly, while the y subqueries need an EXISTS
            ' lookup into TblItem.
            If _itemFilterController IsNot Nothing AndAlso _itemFilterController.SelectedGroupID.HasValue Then
                WhereCond &= " AND c.ItemFilterGroupID=@SilaItemSaleFilterGroupID"
                WhereCond23 &= " AND EXISTS(SELECT 1 FROM dbo.TblItem scoped_item WHERE scoped_item.ItemID=y.ItemID AND scoped_item.ItemFilterGroupID=@SilaItemSaleFilterGroupID)"
                ItemCond &= " AND a.ItemFilterGroupID=@SilaItemSaleFilterGroupID"
                paramList.Add(New SqlClient.SqlParameter("@SilaItemSaleFilterGroupID", SqlDbType.BigInt) With {.Value = _itemFilterController.SelectedGroupID.Value})
            End If
            If _itemFilterController IsNot Nothing AndAlso _itemFilterController.SelectedClassificationID.HasValue Then
                WhereCond &= " AND c.ItemFilterClassificationID=@SilaItemSaleFilterClassificationID"
                WhereCond23 &= " AND EXISTS(SELECT 1 FROM dbo.TblItem scoped_item WHERE scoped_item.ItemID=y.ItemID AND scoped_item.ItemFilterClassificationID=@SilaItemSaleFilterClassificationID)"
                ItemCond &= " AND a.ItemFilterClassificationID=@SilaItemSaleFilterClassificationID"
                paramList.Add(New SqlClient.SqlParameter("@SilaItemSaleFilterClassificationID", SqlDbType.BigInt) With {.Value = _itemFilterController.SelectedClassificationID.Value})
            End If
            ' Each alias gets its own parameter name, since all three clauses add to the same
            ' paramList.
            WhereCond &= BuildItemOnPayFilterClause("c", paramList, "@SilaItemSaleItemOnPayC")
            WhereCond23 &= BuildItemOnPayExistsClause("y.ItemID", paramList, "@SilaItemSaleItemOnPayY")
            ItemCond &= BuildItemOnPayFilterClause("a", paramList, "@SilaItemSaleItemOnPayA")

            WhereCond += SilaInventoryReportQueryPolicy.DateRange("b.DocumentDate", FromDate.EditValue, ToDate.EditValue, paramList, "@SaleDate")
            WhereCond23 += SilaInventoryReportQueryPolicy.DateRange("z.DocumentDate", FromDate.EditValue, ToDate.EditValue, paramList, "@SaleRelatedDate")

            If OBJ.ToDec(StoreID.Text) <> 0 Then
                WhereCond += " AND a.StoreID=" & OBJ.ToDec(StoreID.Text)
                WhereCond23 += " AND y.StoreID=" & OBJ.ToDec(StoreID.Text)
            End If

            ' The expiry date is embedded as a yyyy-MM-dd literal and is applied only when the
            ' text parses as a date.
            If IsDate(SlahiaDate.Text.Trim) Then
                WhereCond += " AND a.SlahiaDate='" & Format(CDate(SlahiaDate.Text), "yyyy-MM-dd") & "' "
                WhereCond23 += " AND y.SlahiaDate='" & Format(CDate(SlahiaDate.Text), "yyyy-MM-dd") & "' "
            End If

            ' The three modes exclude each other. The default mode drops every document with
            ' DocumentWait=1.
            If ChWaitHarakaOnly.IsOn Then
                WhereCond &= " AND b.DocumentWait=1  AND (b.FatoraType IS NULL OR b.FatoraType<>2)"
                WhereCond23 &= " AND z.DocumentWait=1  AND (z.FatoraType IS NULL OR z.FatoraType<>2)"
            ElseIf ChHajezHarakaOnly.IsOn Then
                WhereCond &= " AND b.FatoraType=2"
                WhereCond23 &= " AND z.FatoraType=2"
            Else
                WhereCond &= " AND b.DocumentWait<>1"
                WhereCond23 &= " AND z.DocumentWait<>1"
            End If

            ' Index 0 means no filter; index n filters FatoraType n-1. For example, selected index
            ' 3 gives FatoraType=2.
            If FatoraType.SelectedIndex > 0 Then
                WhereCond &= " AND b.FatoraType=" & OBJ.ToDec(FatoraType.SelectedIndex - 1)
                WhereCond23 &= " AND z.FatoraType=" & OBJ.ToDec(FatoraType.SelectedIndex - 1)
            End If

            If OBJ.ToDec(TreeID_Mandob.Text) <> 0 Then
                WhereCond += " AND b.TreeID_Mandob=" & OBJ.ToDec(TreeID_Mandob.Text)
                WhereCond23 += " AND z.TreeID_Mandob=" & OBJ.ToDec(TreeID_Mandob.Text)
            End If

            If OBJ.ToDec(ShippingComID.Text) <> 0 Then
                WhereCond += " AND b.ShippingComID=" & OBJ.ToDec(ShippingComID.Text)
                WhereCond23 += " AND z.ShippingComID=" & OBJ.ToDec(ShippingComID.Text)
            End If

            If OBJ.ToDec(GarmetraAmalID.Text) <> 0 Then
                WhereCond += " AND b.GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text)
                WhereCond23 += " AND z.GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text)
            End If

            ' Inputs are suspended only after all values have been read. Finally disposes the
            ' suspension even when the query fails.
            filterSuspension = SilaReportFilterPresentation.SuspendInputs(ReportFilterLayout, ReportDrawerLayout, PanelControl1)

            Dim AddQry$ = ""
            Dim ReportQry As DataTable = Nothing

            If activeButton.Name = BtnTopItemSale.Name Or activeButton.Name = BtnBottomItemSale.Name Then
                ' QRY1 is the shared FROM clause for the correlated subqueries. Its y/z aliases
                ' keep them apart from the outer a/b, and each subquery links back through
                ' y.ItemID=a.ItemID.
                Dim QRY1 = "From TblFatoraHaraka y JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType ) "
                ' SoldKmia is SUM(KmiaPay)-SUM(KmiaShra) over matching type-1 and type-3 sheet
                ' lines. For example, totals of 10 and 3 give 7, and ISNULL gives 0 when no line
                ' matches.
                AddQry = ",(SELECT ISNULL(CONVERT(decimal(28,6), SUM(KmiaPay)-SUM(KmiaShra)),0) " & QRY1 &
                         "WHERE y.ItemID=a.ItemID AND z.Del<>1 AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=1)  OR z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=3) ) " & WhereCond23 & " ) AS SoldKmia"

                ' Value is the type-1 total of [Sum]*CurrSarf minus the type-3 total. For example,
                ' 500 and 120 give 380. WhereCond23 is applied to both halves, so they use the
                ' same filters as the outer query.
                Dim MakhzonSelect = "( (SELECT ISNULL(CONVERT(decimal(28,6), SUM(y.[Sum]*y.CurrSarf)),0) " & QRY1 &
                                    "WHERE y.ItemID=a.ItemID AND z.Del<>1 AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=1) ) " & WhereCond23 & " )  -  " &
                                    "(SELECT ISNULL(CONVERT(decimal(28,6), SUM(y.[Sum]*y.CurrSarf)),0) " & QRY1 &
                                    "WHERE y.ItemID=a.ItemID AND z.Del<>1 AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=3) ) " & WhereCond23 & " ) )"

                ' The same expression appears twice: as text formatted with three decimals for
                ' display, and as a raw number in __Number_Sum. Both copies of the subqueries are
                ' evaluated.
                AddQry &= ",FORMAT(" & MakhzonSelect & ", 'n3') AS Sum, " & MakhzonSelect & " AS __Number_Sum"
                ' The outer query groups filtered movement lines by item, so only items with at
                ' least one matching line appear. UnitName comes from the first unit flagged
                ' UnitDefult=1.
                Dim sqlCommand As String =
                        "SELECT a.ItemID, c.ItemName, (SELECT UnitName FROM TblUnity WHERE UnitID=(SELECT TOP(1) UnitID FROM TblUnity WHERE ItemID=a.ItemID AND UnitDefult=1)) AS UnitName " & AddQry & " " &
                            "FROM TblFatoraHaraka a JOIN TblFatora b On (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " &
                            "JOIN TblItem c On a.ItemId= c.ItemID " &
                            " JOIN TblSheet s ON a.DocumentType=s.SheetID" &
                            " WHERE  ( a.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=1)  OR a.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=3)  ) AND b.Del<>1  " & WhereCond & " " &
                            "GROUP BY a.ItemID, c.ItemName " & OrderBy & " "
                ' Task.Run keeps the UI thread free during the query. The connection string comes
                ' from the earlier snapshot, not from OBJ.SQLconn.
                ReportQry = Await Task.Run(Function() SilaQueryApiClient.LoadTablePreferReader(sqlCommand, sqlConnectionString, paramList))

            ElseIf activeButton.Name = ItemNotSale.Name Then
                ' With no store selected, quantity and value come from the item-level
                ' ItemMelsavel. Otherwise they come from TblStoreItem rows for the chosen store.
                If OBJ.ToDec(StoreID.Text) = 0 Then
                    AddQry = " ,ItemMelsavel AS SoldKmia, FORMAT((ItemMelsavel*ItemCost), 'n3') AS Sum, (ItemMelsavel*ItemCost) AS __Number_Sum"
                Else
                    AddQry = " ,(SELECT StoreMelsavel FROM TblStoreItem WHERE ItemID=a.ItemID AND StoreID=" & OBJ.ToDec(StoreID.Text) & ") AS SoldKmia" &
                        ", FORMAT(((SELECT SUM(StoreMelsavel) FROM TblStoreItem WHERE ItemID=a.ItemID AND StoreID=" & OBJ.ToDec(StoreID.Text) & ")*ItemCost), 'n3') AS Sum" &
                        ",((SELECT SUM(StoreMelsavel) FROM TblStoreItem WHERE ItemID=a.ItemID AND StoreID=" & OBJ.ToDec(StoreID.Text) & ")*ItemCost) AS __Number_Sum"
                End If
                ' Lists TblItem rows with no matching movement line under WhereCond23, further
                ' narrowed by ItemCond.
                Dim dtItemNotSale As String =
                        "SELECT ItemID, ItemName, (SELECT UnitName FROM TblUnity WHERE UnitID=(SELECT TOP(1) UnitID FROM TblUnity WHERE ItemID=a.ItemID AND UnitDefult=1)) AS UnitName " & AddQry & " " &
                            "FROM TblItem a WHERE ItemID NOT IN (SELECT a.ItemID From TblFatoraHaraka y JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType ) " &
                            "WHERE y.ItemID=a.ItemID AND z.Del<>1 AND (z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=1)  OR z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=3) ) " & WhereCond23 & " )  " & ItemCond & " "
                ReportQry = Await Task.Run(Function() SilaQueryApiClient.LoadTablePreferReader(dtItemNotSale, sqlConnectionString, paramList))
            End If

            ' Rendering goes ahead only if the connection, number format, user and authorization
            ' scope still match the snapshot and the permissions still hold. If not, the fetched
            ' table is discarded without any message.
            If OBJ.SQLconn IsNot Nothing AndAlso numberFormatSnapshot.BelongsTo(OBJ.SQLconn.ConnectionString) AndAlso signedUserId = CLng(OBJ.ToDec(User)) AndAlso String.Equals(authorization, VelratoWorkspaceAuthorizationService.CurrentScopeIdentity(), StringComparison.Ordinal) AndAlso SilaInventoryReportQueryPolicy.CanViewAmounts() AndAlso (activeButton IsNot ItemNotSale OrElse SilaInventoryReportQueryPolicy.CanViewCosts()) Then
                Dim xtraReportRptItemSale As New RptItemSale
                ' The report binds directly to the returned table, so its columns must include
                ' UnitName, SoldKmia, Sum and __Number_Sum.
                xtraReportRptItemSale.DataSource = ReportQry
                xtraReportRptItemSale.Parameters("FromDate").Value = FromDate.EditValue
                xtraReportRptItemSale.Parameters("ToDate").Value = ToDate.EditValue

                xtraReportRptItemSale.Parameters("RptTitel").Value = reportTitle
                xtraReportRptItemSale.Parameters("UserName").Value = UserCaption
                xtraReportRptItemSale.DisplayName = reportTitle
                ' FrmReport is the shared default instance. Its document fields are cleared so
                ' values from a previous report do not appear.
                My.Forms.FrmReport.DocumentTitel = reportTitle
                My.Forms.FrmReport.DocumentNo = ""
                My.Forms.FrmReport.HesabNum = ""
                My.Forms.FrmReport.reciver_number = ""



                ' Applies the captured number format before CreateDocument, so the output uses the
                ' settings that were current when the click started.
                VelratoNumberOutputOnly.Prepare(xtraReportRptItemSale, numberFormatSnapshot)


                xtraReportRptItemSale.CreateDocument()
                My.Forms.FrmReport.docViewer.DocumentSource = xtraReportRptItemSale
                My.Forms.FrmReport.docViewer.Refresh()
                ' ShowDialog is modal, so the history entry below is written only after the viewer
                ' closes.
                My.Forms.FrmReport.ShowDialog()


                SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & reportTitle & " ]   عند الساعة: " & Now() & " ")
            End If
        Catch ex As Exception
            ' Any failure in filter building, the query or rendering ends up here. Finally still
            ' restores the inputs and the busy flag.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطـأ في جلب حـركـة الصنــف.", ex, "FrmMakhzonHaraka.BtnTopItemSale_Click", Me, "خطـأ في جلب حـركـة الصنــف" & vbCrLf & ex.Message, MessageBoxIcon.Error)
        Finally
            ' Filter inputs are restored before the flag clears, and the command refresh after it,
            ' so the UI shows the form as idle.
            If filterSuspension IsNot Nothing Then filterSuspension.Dispose()
            _reportQueryRunning = False
            RefreshManufacturingDemandCommand()
        End Try

    End Sub

End Class
