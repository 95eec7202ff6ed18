' Runs the item search for the form and binds the result to GridControl1. FillGrid adds the
' optional category, filter group and filter classification conditions as SQL parameters. It
' snapshots the connection, authorization scope, stock lookup, balance store and sheet settings
' before its first await, and checks them again after each await so that a result built for an old
' context is dropped. FillGridItemGroup and FillGridItemAltasnef only clear GridControl2 and
' GridControl3 after yielding.
Imports System.Threading
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports ZaldaTor

Partial Public Class FrmSearchItem
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' Query is WHERE text appended after the standard filters. A requestVersion of 0 is never
    ''' treated as stale. Any other value must still equal _fillGridRequestVersion when the data
    ''' arrives: for example, 5 against a current 6 exits without binding.
    ''' </summary>
    Public Async Function FillGrid(Optional Query As String = "",
                                   Optional ct As CancellationToken = Nothing,
                                   Optional requestVersion As Integer = 0,
                                   Optional barcodeJoins As String = "") As Task
        Try
            ' Only the three filter IDs travel as BigInt parameters. The other values below are
            ' concatenated into the SQL text.
            Dim params As New List(Of SqlClient.SqlParameter)()

            If _selectedItemCategoryID.HasValue Then
                ' Matches items whose category the closure view lists as a descendant of the
                ' selected category.
                Query &= " AND EXISTS(SELECT 1 FROM dbo.ViewItemCategoryClosure selected_scope WHERE selected_scope.AncestorCategoryID=@SilaCategoryID AND selected_scope.DescendantCategoryID=a.ItemCategoryID)"
                params.Add(New SqlClient.SqlParameter("@SilaCategoryID", SqlDbType.BigInt) With {.Value = _selectedItemCategoryID.Value})
            End If
            ' Group and classification conditions are independent ANDs, so setting both keeps only
            ' items that match both.
            If SelectedItemFilterGroupID.HasValue Then
                Query &= " AND a.ItemFilterGroupID=@SilaFilterGroupID"
                params.Add(New SqlClient.SqlParameter("@SilaFilterGroupID", SqlDbType.BigInt) With {.Value = SelectedItemFilterGroupID.Value})
            End If
            If SelectedItemFilterClassificationID.HasValue Then
                Query &= " AND a.ItemFilterClassificationID=@SilaFilterClassificationID"
                params.Add(New SqlClient.SqlParameter("@SilaFilterClassificationID", SqlDbType.BigInt) With {.Value = SelectedItemFilterClassificationID.Value})
            End If

            Dim SubQueryForCalculateSells As String = ""
            ' Captured after the filter clauses are appended, so it is blank only when Query is
            ' empty and no category, group or classification is selected. If turns a Nothing Query
            ' into an empty string.
            Dim strFullTextSearchRelatedProducts = If(Query, String.Empty)


            ' Exits early, before any await or query, when the stock lookup is already out of
            ' date.
            If Not StockLookupIsCurrent() Then Exit Function
            ' These values are snapshotted before the first await so the checks after each await
            ' can detect a change, such as a new balance store, made while waiting.
            Dim stockLookupScope As SilaInventoryStockLookup = _stockLookupScope
            Dim balanceStoreSnapshot As Long = BalanceStoreID
            Dim showItemImageInGrid As Boolean = GridView1.Columns.ColumnByName(colItemImage.Name).Visible
            Dim connectionStringSnapshot = TelvaBexModule.OBJ.SQLconn.ConnectionString
            Dim scopeSignature = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
            Dim allowFatoraItemGroupSheetSnapshot As Boolean = AllowFatoraItemGroupSheet
            Dim documentTypeSheetSnapshot As Long = DocumentType_Sheet
            ' ConfigureAwait(True) resumes on the form's context, which the later code needs
            ' because it touches the grid controls.
            Await EnsureTblItemColumnNamesAsync(ct).ConfigureAwait(True)
            ct.ThrowIfCancellationRequested()
            ' If the connection, scope, stock lookup or store changed during the await, the method
            ' exits quietly and the grid keeps its old rows.
            If connectionStringSnapshot <> TelvaBexModule.OBJ.SQLconn.ConnectionString OrElse
               scopeSignature <> VelratoWorkspaceAuthorizationService.CurrentScopeIdentity() OrElse
               Not StockLookupIsCurrent() OrElse stockLookupScope IsNot _stockLookupScope OrElse
                balanceStoreSnapshot <> BalanceStoreID Then
                Exit Function
            End If

            If allowFatoraItemGroupSheetSnapshot Then
                ' Uses the snapshotted sheet ID so the filter matches the state that was checked.
                SubQueryForCalculateSells &= " AND EXISTS(SELECT 1 FROM dbo.ViewItemEffectiveSheetScope sheet_scope WHERE sheet_scope.SheetID=" & documentTypeSheetSnapshot & " AND sheet_scope.ItemID=a.ItemID) "
            End If

            Dim sqlFinalSearchQueryJoinOrWhereStoreID As String = ""
            Dim sqlFinalSearchQuerySumAvailableFoo As String = ""


            ' A store of 0 adds no stock join. Otherwise StoreMelsavel is summed per item for that
            ' store, which gives one row per ItemID, so the LEFT JOIN cannot duplicate item rows.
            If balanceStoreSnapshot <> 0 Then
                sqlFinalSearchQueryJoinOrWhereStoreID = " LEFT JOIN (SELECT ItemID, SUM(StoreMelsavel) AS StoreMelsavel FROM TblStoreItem WHERE StoreID = " & balanceStoreSnapshot & " GROUP BY ItemID) st ON a.ItemID = st.ItemID "
            End If

            ' The select list depends on the same store snapshot and on whether the image column
            ' is visible, so it lines up with the join above.
            Dim searchSelectList = BuildSearchSelectList(balanceStoreSnapshot, showItemImageInGrid)
            ' The TOP(0) derived table returns no rows, so its NOT EXISTS never removes an item.
            ' It still makes SQL Server bind every listed column, so the statement fails when the
            ' schema lacks one. The caller's Query and the sheet filter are appended last.
            Dim sqlFinalSearchQuery As String = "SELECT " & sqlFinalSearchQuerySumAvailableFoo & " " & searchSelectList & " FROM TblItem a LEFT JOIN TblCurrency d ON a.ItemCurrID = d.CurrID " &
                                                       " LEFT JOIN dbo.TblItemCategory cat ON cat.CategoryID=a.ItemCategoryID " &
                                                       " LEFT JOIN dbo.ViewItemCategoryPath categoryPath ON categoryPath.CategoryID=a.ItemCategoryID " &
                                                       " LEFT JOIN dbo.TblItemFilterGroup filterGroup ON filterGroup.FilterGroupID=a.ItemFilterGroupID AND filterGroup.Del=0 " &
                                                       " LEFT JOIN dbo.TblItemFilterClassification filterClassification ON filterClassification.FilterClassificationID=a.ItemFilterClassificationID AND filterClassification.FilterGroupID=a.ItemFilterGroupID AND filterClassification.Del=0 " &
                                                       " LEFT JOIN dbo.TblItemLegacyTaxonomy legacy ON legacy.ItemID=a.ItemID " & sqlFinalSearchQueryJoinOrWhereStoreID & barcodeJoins &
                                                       " WHERE a.ItemStopHaraka<>1 AND a.Del<>1 " & SilaItemMasterQueryHelper.StandardItemFilter(TelvaBexModule.OBJ.SQLconn.ConnectionString, "a") & AllowedItemFilter() & " " & "AND NOT EXISTS (SELECT 1 FROM (SELECT TOP(0) schemaItem.ItemID AS C01,schemaItem.ItemCode AS C02,schemaItem.ItemCategoryID AS C03,schemaItem.ItemFilterGroupID AS C04,schemaItem.ItemFilterClassificationID AS C05,schemaCategory.CategoryID AS C06,schemaCategory.CategoryCode AS C07,schemaCategory.CategoryName AS C08,schemaCategory.ParentCategoryID AS C09,schemaCategory.IsActive AS C10,schemaCategory.SortOrder AS C11,schemaCategory.Del As C12,schemaPath.CategoryID AS C13,schemaPath.FullPath AS C14,schemaClosure.AncestorCategoryID AS C15,schemaClosure.DescendantCategoryID AS C16,schemaLegacy.ItemID AS C17,schemaLegacy.LegacyGroupName AS C18,schemaLegacy.LegacyClassificationName AS C19,schemaGroup.FilterGroupID AS C20,schemaGroup.GroupName AS C21,schemaGroup.Del As C22,schemaClassification.FilterClassificationID AS C23,schemaClassification.FilterGroupID As C24,schemaClassification.ClassificationName As C25,schemaClassification.Del As C26,schemaSheet.ItemCategoryID AS C27,schemaSheet.SheetID AS C28,schemaEffectiveSheet.SheetID AS C29,schemaEffectiveSheet.ItemID AS C30 FROM dbo.TblItem schemaItem CROSS JOIN dbo.TblItemCategory schemaCategory CROSS JOIN dbo.ViewItemCategoryPath schemaPath CROSS JOIN dbo.ViewItemCategoryClosure schemaClosure CROSS JOIN dbo.TblItemLegacyTaxonomy schemaLegacy CROSS JOIN dbo.TblItemFilterGroup schemaGroup CROSS JOIN dbo.TblItemFilterClassification schemaClassification CROSS JOIN dbo.TblItemCategoryAndSheet schemaSheet CROSS JOIN dbo.ViewItemEffectiveSheetScope schemaEffectiveSheet) schemaRequired)" &
                                                         strFullTextSearchRelatedProducts & " " & SubQueryForCalculateSells
            ct.ThrowIfCancellationRequested()
            ' The loader receives a preflight query that returns the name of each dbo table or
            ' view that is missing or lacks a listed column. It also receives the schema-exception
            ' factory, the parameters, a timeout of 30 and the token.
            Dim dt = Await VelratoReadOnlyDataLoader.ExecuteSessionPreflightDataTableAsync(
                "Validation.ItemSearch.Schema",
                sqlFinalSearchQuery,
                "SELECT DISTINCT r.ObjectName FROM (VALUES (N'TblItem',N'U',N'ItemID'),(N'TblItem',N'U',N'ItemCode'),(N'TblItem',N'U',N'ItemCategoryID'),(N'TblItem',N'U',N'ItemFilterGroupID'),(N'TblItem',N'U',N'ItemFilterClassificationID'),(N'TblItemCategory',N'U',N'CategoryID'),(N'TblItemCategory',N'U',N'CategoryCode'),(N'TblItemCategory',N'U',N'CategoryName'),(N'TblItemCategory',N'U',N'ParentCategoryID'),(N'TblItemCategory',N'U',N'IsActive'),(N'TblItemCategory',N'U',N'SortOrder'),(N'TblItemCategory',N'U',N'Del'),(N'ViewItemCategoryPath',N'V',N'CategoryID'),(N'ViewItemCategoryPath',N'V',N'FullPath'),(N'ViewItemCategoryClosure',N'V',N'AncestorCategoryID'),(N'ViewItemCategoryClosure',N'V',N'DescendantCategoryID'),(N'TblItemLegacyTaxonomy',N'U',N'ItemID'),(N'TblItemLegacyTaxonomy',N'U',N'LegacyGroupName'),(N'TblItemLegacyTaxonomy',N'U',N'LegacyClassificationName'),(N'TblItemFilterGroup',N'U',N'FilterGroupID'),(N'TblItemFilterGroup',N'U',N'GroupName'),(N'TblItemFilterGroup',N'U',N'Del'),(N'TblItemFilterClassification',N'U',N'FilterClassificationID'),(N'TblItemFilterClassification',N'U',N'FilterGroupID'),(N'TblItemFilterClassification',N'U',N'ClassificationName'),(N'TblItemFilterClassification',N'U',N'Del'),(N'TblItemCategoryAndSheet',N'U',N'ItemCategoryID'),(N'TblItemCategoryAndSheet',N'U',N'SheetID'),(N'ViewItemEffectiveSheetScope',N'V',N'SheetID'),(N'ViewItemEffectiveSheetScope',N'V',N'ItemID')) r(ObjectName,ObjectType,ColumnName) WHERE OBJECT_ID(N'dbo.'+r.ObjectName,r.ObjectType) IS NULL OR NOT EXISTS (SELECT 1 FROM sys.columns c WHERE c.object_id=OBJECT_ID(N'dbo.'+r.ObjectName,r.ObjectType) AND c.name=r.ColumnName)",
                AddressOf SilaItemMasterQueryHelper.CreateSearchSchemaException,
                params,
                30,
                ct).ConfigureAwait(True)
            ' This second re-check covers changes made while the search query ran.
            If connectionStringSnapshot <> TelvaBexModule.OBJ.SQLconn.ConnectionString OrElse
               scopeSignature <> VelratoWorkspaceAuthorizationService.CurrentScopeIdentity() OrElse
               Not StockLookupIsCurrent() OrElse stockLookupScope IsNot _stockLookupScope OrElse
                balanceStoreSnapshot <> BalanceStoreID Then
                Exit Function
            End If
            ' Nothing is bound if the call was cancelled, the form is unavailable or a newer
            ' versioned request has started.
            If ct.IsCancellationRequested OrElse IsFormUnavailable() OrElse
               (requestVersion <> 0 AndAlso requestVersion <> _fillGridRequestVersion) Then Exit Function


            ApplyMainGridRowHeight(dt)
            ' The keep-focus flag is consumed by this bind. When the focused row yields no ID, the
            ' remembered _restoreFocusItemID is used instead.
            Dim keepFocus = _keepFocusOnNextBind
            _keepFocusOnNextBind = False
            Dim focusedItemID As Long = If(keepFocus, FocusedSearchItemID(), 0)
            If keepFocus AndAlso focusedItemID = 0 AndAlso _restoreFocusItemID > 0 Then focusedItemID = _restoreFocusItemID
            ' The scroll position and keyboard focus are captured before rebinding so
            ' FocusSearchItemRow can restore them.
            Dim topRowIndex = GridView1.TopRowIndex
            Dim wasFocused = keepFocus AndAlso GridControl1.ContainsFocus
            ' Both updates are opened so the grid does not repaint during the swap. The Finally
            ' block always closes them, even if binding throws, so the grid is not left locked.
            GridControl1.BeginUpdate()
            GridView1.BeginDataUpdate()
            Try
                GridControl1.DataSource = dt
                ' The version is recorded only after the DataSource assignment succeeds.
                _lastSuccessfulFillGridVersion = requestVersion
            Finally
                GridView1.EndDataUpdate()
                GridControl1.EndUpdate()
            End Try
            ' Focus is restored after EndUpdate, once the view holds the new rows.
            If focusedItemID > 0 Then FocusSearchItemRow(focusedItemID, topRowIndex, wasFocused)

            '----------------------------------- Clear Old || Fatora Data -----------------------------------
            If strFullTextSearchRelatedProducts.Trim() = "" Then
                GridControl2.DataSource = Nothing
                GridControl3.DataSource = Nothing
            End If
        Catch ex As OperationCanceledException
        Catch ex As Exception
            ' Errors from cancelled, closed or superseded requests are swallowed without touching
            ' the grids.
            If ct.IsCancellationRequested OrElse IsFormUnavailable() Then Exit Function
            If requestVersion <> 0 AndAlso requestVersion <> _fillGridRequestVersion Then Exit Function
            ' Resets the last-load markers, ItemID and all three grids so no stale result or
            ' selection remains beside the error.
            _lastSuccessfulFillGridVersion = -1
            _lastAppliedRequestSignature = String.Empty
            ItemID = 0
            GridControl1.DataSource = Nothing
            GridControl2.DataSource = Nothing
            GridControl3.DataSource = Nothing
            ' Shows the exception through the shared error dialog, tagged with this method's name
            ' and owned by this form.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "حدث خطأ أثناء تحميل البيانات.", ex, "FrmSearchItem.FillGrid", Me,
                "حدث خطأ أثناء تحميل البيانات: " & ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Function

    ''' <summary>
    ''' Task.Yield returns an incomplete task to the caller first. Cancellation is then checked
    ''' before GridControl2 is cleared on the later continuation.
    ''' </summary>
    Public Async Function FillGridItemGroup(Optional Query As String = "",
                                            Optional ct As CancellationToken = Nothing,
                                            Optional requestVersion As Integer = 0) As Task
        Await Task.Yield()
        If ct.IsCancellationRequested Then Exit Function
        '----------------------------------- Clear Old || Fatora Data -----------------------------------
        GridControl2.DataSource = Nothing

    End Function
    ''' <summary>
    ''' Behaves like FillGridItemGroup but clears GridControl3.
    ''' </summary>
    Public Async Function FillGridItemAltasnef(Optional Query As String = "",
                                               Optional ct As CancellationToken = Nothing,
                                               Optional requestVersion As Integer = 0) As Task
        Await Task.Yield()
        If ct.IsCancellationRequested Then Exit Function
        '----------------------------------- Clear Old || Fatora Data -----------------------------------
        GridControl3.DataSource = Nothing

    End Function

End Class
