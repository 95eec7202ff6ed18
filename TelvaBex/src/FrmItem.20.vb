' Runs the item cost repair as a preview, confirm and apply sequence, and loads the item grid and
' the unit grid for this form. The repair first captures the connection string, the user number
' and the cost flag. It builds the preview and applies the repair on background tasks, and checks
' twice that nothing changed before it acts: after the preview and after the dialog closes.
' FillGrid builds one large SELECT from form options and tags each call with a version number
' before binding its result. FillUnity lists the current item's non-default units and clears the
' unit editors.
Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    Friend Shared Async Function RunItemCostRepairAsync(owner As IWin32Window) As Task(Of Boolean)
        If Not CanRunItemCostRepair() Then
            XtraMessageBox.Show("ليس لديك صلاحية عرض التكلفة وتعديل بيانات الأصناف.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' The shared flag is set before the first Await, so a second call made while a repair is
        ' still pending returns False without any message.
        If _costRepairRunning Then Return False
        _costRepairRunning = True

        Try
            ' The connection string is captured once, and is empty when there is no connection.
            ' Both background calls and the later comparisons use this same value.
            Dim connectionString As String = If(TelvaBexModule.OBJ.SQLconn Is Nothing, "", TelvaBexModule.OBJ.SQLconn.ConnectionString)
            Dim userNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            ' The flag is False when ProgDr is Nothing. Otherwise it is True only when
            ' CostAsSarShra converts to a nonzero value.
            Dim costAsSarShra As Boolean = TelvaBexModule.ProgDr IsNot Nothing AndAlso TelvaBexModule.OBJ.ToDec(TelvaBexModule.ProgDr("CostAsSarShra"), Nothing) <> 0

            ' A failure to show or close the wait form is swallowed, so it can never abort the
            ' repair.
            Try
                SplashScreenManager.ShowDefaultWaitForm("تكلفة الأصناف", "جاري حساب الفروقات دون تعديل البيانات...")
            Catch ex As Exception
            End Try

            ' The background task receives only the captured values and touches no controls.
            Dim previewData As DataTable = Await Task.Run(Function() SilaItemCostService.LoadRepairPreview(connectionString, costAsSarShra))

            Try
                SplashScreenManager.CloseDefaultWaitForm()
            Catch ex As Exception
            End Try

            ' The permission, user or connection may have changed during the await. If any
            ' differs, the method stops silently. Ordinal comparison means any character
            ' difference counts as a change.
            If Not CanRunItemCostRepair() OrElse userNumber <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse TelvaBexModule.OBJ.SQLconn Is Nothing OrElse Not String.Equals(connectionString, TelvaBexModule.OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
                Return False
            End If

            Dim ownerControl As Control = TryCast(owner, Control)
            ' The owner window may have closed during the await, so no message or dialog is shown
            ' for a disposed owner.
            If ownerControl IsNot Nothing AndAlso ownerControl.IsDisposed Then Return False

            If previewData.Rows.Count = 0 Then
                XtraMessageBox.Show("لا توجد فروقات في تكلفة الأصناف وفق معادلة سيلا الحالية.", "تكلفة الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            Using previewForm As New FrmItemCostRepairPreview()
                previewForm.PreviewData = previewData
                ' Anything other than OK, such as Cancel or closing the dialog, ends the run with
                ' no data changed.
                If previewForm.ShowDialog(owner) <> DialogResult.OK Then Return False
            End Using

            ' The same checks run again because the modal dialog can stay open for any length of
            ' time.
            If Not CanRunItemCostRepair() OrElse userNumber <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse TelvaBexModule.OBJ.SQLconn Is Nothing OrElse Not String.Equals(connectionString, TelvaBexModule.OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
                Return False
            End If

            Try
                SplashScreenManager.ShowDefaultWaitForm("تكلفة الأصناف", "جاري إعادة التحقق وتطبيق التصحيح...")
            Catch ex As Exception
            End Try

            ' The history entry is captured before the repair. Its description is replaced
            ' afterwards with the real count.
            Dim historyEntry As VelratoUserHistoryBatchEntry = TelvaBexModule.CaptureUserHistoryEntry(0L, 0L, "تصحيح تكلفة الأصناف", "تصحيح تكلفة الأصناف بعد المعاينة")
            ' Only the rows the user confirmed in the preview are passed to the repair, with the
            ' same connection and cost flag.
            Dim result As SilaItemCostRepairResult = Await Task.Run(Function() SilaItemCostService.ApplyRepair(connectionString, previewData, costAsSarShra))

            Try
                SplashScreenManager.CloseDefaultWaitForm()
            Catch ex As Exception
            End Try

            ' A failed result is turned into an exception, so the Catch block closes the wait form
            ' and shows the error details.
            If Not result.Success Then Throw New Exception(result.ErrorMessage)

            ' When nothing was updated, no history is published.
            If result.UpdatedCount = 0 Then
                XtraMessageBox.Show("لم يتم تعديل تكلفة أي صنف؛ لا توجد فروقات قابلة للتصحيح.", "تكلفة الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            ' For example, 7 updated and 2 skipped gives a description naming 7 items. The message
            ' shows the count of 7 and adds a second line for the 2 skipped.
            historyEntry.MovementDescription = "تصحيح تكلفة " & result.UpdatedCount & " صنف بعد المعاينة"
            SilaStockMutationSql.PublishHistory(connectionString, historyEntry)
            XtraMessageBox.Show("تم تصحيح تكلفة " & result.UpdatedCount & " صنف بنجاح." & If(result.SkippedCount > 0, Environment.NewLine & "تم تجاوز " & result.SkippedCount & " صنف لعدم توفر مصدر تكلفة صالح.", ""), "تكلفة الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        Catch ex As Exception
            Try
                SplashScreenManager.CloseDefaultWaitForm()
            Catch closeEx As Exception
            End Try
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.RunItemCostRepairAsync", Nothing, ex.Message, MessageBoxIcon.Error, "")
            Return False
        Finally
            ' Runs on every exit path, including the early Returns, so a later repair can start.
            _costRepairRunning = False
        End Try
    End Function

    Private Async Function FillGrid(Optional Query As String = "") As Task
        ' Each call takes a new version number. Before binding, that number is checked together
        ' with the current counter and the disposal state.
        Dim requestVersion As Integer = Interlocked.Increment(_itemGridRefreshVersion)

        Try
            Dim Z As String
            ' Subquery for the newest qualifying line of the item from sheets of document types 2,
            ' 6 or 14. Lines are ordered by DocumentDate, then IDNumber. CurrSar is divided by
            ' UnitKmia, with 0 or NULL treated as 1, then the currency name is appended. For
            ' example, 24 / 12 gives "2.000 " plus the name. The trailing comma lets the next
            ' select items follow.
            Dim ReportQuery As String = "(SELECT TOP(1) (CONVERT(nVarchar, FORMAT(CurrSar/ISNULL(NULLIF(UnitKmia, 0), 1), 'n3')) + ' ' + CONVERT(nVarchar, (SELECT CurrName FROM TblCurrency WHERE CurrID=y.CurrID))) " _
                & "As LastItemSarShra FROM TblFatoraHaraka y JOIN TblFatora z On ( y.FatoraID=z.FatoraID And y.DocumentType=z.DocumentType)" _
                & " JOIN TblSheet s On y.DocumentType=s.SheetID  " _
                & " WHERE ItemID=a.ItemID And (s.DocumentType=2 Or s.DocumentType=6 Or s.DocumentType=14) AND y.KmiaShra>0 AND ISNULL(y.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1" _
                & " And (s.DocumentType=2 Or s.DocumentType=6 Or s.DocumentType=14) AND y.KmiaShra>0 AND ISNULL(y.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 And z.DocumentWait<>1 And z.Del<>1 " _
                & " ORDER BY z.DocumentDate DESC, y.IDNumber DESC) AS ItemLastSarShra, "
            Z = ""
            Dim LargeImageSelectList As String = "a.*"

            ' When the image column is hidden, a cached zero-row schema query supplies the column
            ' names. ItemImage is then selected as a NULL varbinary, so the column still exists
            ' but no image bytes are read.
            If colItemImage.Visible = False Then
                Dim schemaTable = Await VelratoReadOnlyDataLoader.GetCachedDataTableAsync("Static.TblItem.Schema", "SELECT TOP(0) * FROM TblItem", 30, CancellationToken.None)
                If schemaTable IsNot Nothing AndAlso schemaTable.Columns.Contains("ItemImage") Then
                    Dim selectedColumns As New List(Of String)
                    For Each column As DataColumn In schemaTable.Columns
                        If String.Equals(column.ColumnName, "ItemImage", StringComparison.OrdinalIgnoreCase) Then
                            selectedColumns.Add("CAST(NULL AS varbinary(max)) AS [ItemImage]")
                        Else
                            ' Doubling "]" keeps a column name containing a bracket correctly
                            ' quoted.
                            selectedColumns.Add("a.[" & column.ColumnName.Replace("]", "]]") & "]")
                        End If
                    Next
                    LargeImageSelectList = String.Join(", ", selectedColumns)
                End If
            End If

            ' Stock is shown in the largest unit. For example, ItemMelsavel 120 with a largest
            ' UnitKmia of 12 gives "10.000".
            Dim qItemPriceUnit As String = If(ChReportWithBigUnity.Checked, " FORMAT(ItemMelsavel/(SELECT TOP(1) ISNULL(UnitKmia,1) FROM TblUnity WHERE ItemID=a.ItemID ORDER BY UnitKmia DESC),'0.000') AS ItemMelsavel, " _
                & " (SELECT TOP(1) UnitName FROM TblUnity WHERE ItemID=a.ItemID ORDER BY UnitKmia DESC) AS DefultUnitName, " _
                & " (SELECT TOP(1) UnitSar FROM TblUnity WHERE ItemID=a.ItemID ORDER BY UnitKmia DESC) AS ItemSar,  ", "")
            Dim sql As String
            ' The LEFT JOINs keep items that have no category, filter group, classification or
            ' legacy taxonomy, with NULL in those columns. Rows with Del = 1 are excluded. Query
            ' is appended as raw SQL at the very end of the statement.
            sql = "SELECT " & Z & qItemPriceUnit & ReportQuery _
                & " (SELECT TOP(1) UnitName FROM TblUnity WHERE ItemID=a.ItemID AND UnitDefult=1) AS DefultUnitName, " _
                & " FORMAT(CONVERT(DATE, a.CarYearMade), 'yyyy-MM') AS CarYearMade, " _
                & LargeImageSelectList & ", " _
                & " REPLACE(cp.FullPath,N' / ',N' \ ') AS ItemCategory, " _
                & "fg.GroupName AS ItemFilterGroup, " _
                & " fc.ClassificationName AS ItemFilterClassification, " _
                & " lt.LegacyGroupName AS ItemGroup, " _
                & "lt.LegacyClassificationName AS ItemAltasnef, " _
                & " (CarStoreName + ' | ' + CONVERT(nvarchar, CarStoreDate)) AS CarStoreInfo, " _
                & " (CarHajezName + ' | ' + CONVERT(nvarchar, CarHajezDate)) AS CarHajezInfo, " _
                & " (CarSaleName + ' | ' + CONVERT(nvarchar, CarSaleDate)) AS CarSaleInfo, " _
                & "(SELECT CurrName FROM TblCurrency WHERE CurrID=a.ItemCurrID) AS ItemCurrName" _
                & " FROM dbo.TblItem a" _
                & " LEFT JOIN dbo.ViewItemCategoryPath cp ON cp.CategoryID=a.ItemCategoryID" _
                & " LEFT JOIN dbo.TblItemFilterGroup fg ON fg.FilterGroupID=a.ItemFilterGroupID" _
                & " LEFT JOIN dbo.TblItemFilterClassification fc ON fc.FilterClassificationID=a.ItemFilterClassificationID" _
                & " LEFT JOIN dbo.TblItemLegacyTaxonomy lt ON lt.ItemID=a.ItemID" _
                & " WHERE a.Del<>1 " _
                & SilaItemMasterQueryHelper.StandardItemFilter(TelvaBexModule.OBJ.SQLconn.ConnectionString, "a") _
                & Query

            Dim executeQuery = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(sql, 30, CancellationToken.None)

            ' This column is removed from the table before binding, so the grid never receives it.
            If executeQuery.Columns.Contains("ItemFilterGroupScopeKey") Then
                executeQuery.Columns.Remove("ItemFilterGroupScopeKey")
            End If
            ' Checked after the await and before any control is touched.
            If Not FrmItemMasterUiLogic.CanApplyItemGridRefresh(requestVersion, Volatile.Read(_itemGridRefreshVersion), IsDisposed, Disposing) Then Return
            GridControl1.BeginUpdate()
            Try
                ' Row auto height is turned on only up to LargeItemGridRowAutoHeightLimit rows.
                ' Above that limit, rows keep a fixed height. The setting is left alone in grid
                ' edit-form mode.
                If Not IsGridEditForm Then GridView1.OptionsView.RowAutoHeight = executeQuery.Rows.Count <= LargeItemGridRowAutoHeightLimit

                GridControl1.DataSource = executeQuery
            Finally
                ' EndUpdate sits in Finally, so the grid is never left locked if binding throws.
                GridControl1.EndUpdate()
            End Try
        Catch ex As Exception
            ' The same check drops errors from a refresh that may no longer be shown.
            If Not FrmItemMasterUiLogic.CanApplyItemGridRefresh(requestVersion, Volatile.Read(_itemGridRefreshVersion), IsDisposed, Disposing) Then Return
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ أثناء تحميل البيانات.", ex, "FrmItem.FillGrid", Me, "خطأ أثناء تحميل البيانات: " & ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Function

    Private Async Function FillUnity(Optional Query As String = "") As Task
        Try
            Dim PID = TelvaBexModule.OBJ.ToDec(ItemID.Text, Nothing)
            ' With no usable item ID nothing is queried, and the grid keeps its previous rows.
            If PID = 0 Then Return

            ' Only non-default units are listed, so rows come in UnitID order. UnitMelsavel is
            ' ItemMelsavel / UnitKmia; for example, 120 / 12 gives "10.000".
            Dim executeQuery = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync("SELECT *, (SELECT FORMAT(ItemMelsavel/a.UnitKmia,'0.000') FROM TblItem WHERE ItemID=a.ItemID AND UnitID=a.UnitID) AS UnitMelsavel " _
                                              & " FROM TblUnity a WHERE ItemID=" & PID & " AND (UnitDefult IS NULL OR UnitDefult=0) " & Query _
                                              & " ORDER BY CASE WHEN a.UnitDefult=1 THEN 0 ELSE 1 END, a.UnitID ASC", 30, CancellationToken.None)

            GridControl2.DataSource = executeQuery
            ' The unit editors are reset after each load, so no earlier selection stays on screen.
            UnitID.Text = ""
            CType(UnitName, DevExpress.XtraEditors.TextEdit).Text = ""
            UnitKmia.Text = "0.000"
            UnitSar.Text = "0.000"

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ أثناء تحميل البيانات.", ex, "FrmItem.FillUnity", Me, "خطأ أثناء تحميل البيانات: " & ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Function
End Class
