' Builds a movement report for one item: form inputs become SQL filter fragments, the movement
' lines are loaded, and an opening balance from before the from date is added before the running
' balance is computed and bound to the grid. The filter set in Condition1 is reused by the main
' query, the restricted-session totals and the opening-balance query, so all three cover the same
' rows. _reportQueryRunning blocks re-entry, _searchVersion discards results that arrive after a
' newer search or after the form closes, and reportViewState keeps the filter inputs suspended
' until the outer Finally disposes it.
Imports DevExpress.XtraEditors

Partial Public Class FrmItemHaraka
    Inherits DevExpress.XtraEditors.XtraForm


    Private Async Sub BtnSearch_Click(sender As Object, e As EventArgs) Handles BtnSearch.Click
        ' Returns at once while a search is in flight. The flag is cleared only in the outer
        ' Finally, so every exit, including the Exit Sub statements inside the Try, resets it.
        If _reportQueryRunning Then Exit Sub
        _reportQueryRunning = True
        ' Starts as Nothing, so the null-conditional Dispose in Finally does nothing when
        ' validation fails before the inputs are suspended.
        Dim reportViewState As IDisposable = Nothing
        Try
        Try
        If ValidateSelectedItemScope(True) = False Then Exit Sub
        Dim Command As String
        Dim SQL As String
        Dim Condition As String
        Dim WhereCondition As String
        Dim SqlParameters As New List(Of SqlClient.SqlParameter)
        Dim Condition1 As String
        ' Condition1 gathers filters on movement lines (a) and document headers (b). Condition
        ' holds only the date range. It is left out of the opening-balance query, which applies
        ' its own strictly-before-from-date test.
        Condition1 = SilaInventoryReportQueryPolicy.MovementAccessFilter("b", "a")
        ' A value of zero skips the cost-tree filter; the store filter below follows the same
        ' rule.
        If OBJ.ToDec(TreeCostID.Text, Nothing) <> 0 Then Condition1 &= " AND a.TreeCostID=" & OBJ.ToDec(TreeCostID.Text, Nothing)
        Condition1 &= SilaDimensionTags.ProjectCondition("b.ProjectID", ProjectID.Text)

        Condition1 &= VelratoBranchScope.ReportFilter("b.BranchID", BranchID.Text)
        Condition = ""
        ' The date range is the only filter built here that goes through SqlParameters.
        Condition &= SilaInventoryReportQueryPolicy.DateRange("b.DocumentDate", FromDate.EditValue, ToDate.EditValue, SqlParameters, "@ItemMovementDate")
        If OBJ.ToDec(StoreID.Text, Nothing) <> 0 Then Condition1 &= " AND a.StoreID=" & OBJ.ToDec(StoreID.Text, Nothing)


        ' There are three exclusive modes: only waiting documents that are not FatoraType 2, only
        ' FatoraType 2, or everything that is not waiting.
        If ChWaitHarakaOnly.IsOn = True Then
            Condition1 &= " AND b.DocumentWait=1 " & " AND (b.FatoraType IS NULL OR b.FatoraType<>2)"
        ElseIf ChHajezHarakaOnly.IsOn = True Then
            Condition1 &= " AND b.FatoraType=2"
        Else
            Condition1 &= " AND b.DocumentWait<>1"
        End If
        ' Keeps only lines whose SlahiaDate equals the entered day.
        If IsDate(SlahiaDate.Text.Trim) Then Condition1 &= " AND a.SlahiaDate='" & Format(CDate(SlahiaDate.Text), "yyyy-MM-dd") & "' "

        Dim serialNumberValue As String = SerialNumber.Text.Trim()
        If serialNumberValue <> "" Then
            ' EXISTS keeps one row per movement line even when several serial rows match, which a
            ' JOIN would duplicate.
            Condition1 &= " AND EXISTS (SELECT 1 FROM dbo.TblSerialNumber sn WHERE sn.ItemIDNumber=a.IDNumber AND sn.SerialItemID=a.ItemID AND sn.FatoraID=a.FatoraID AND sn.DocumentType=a.DocumentType AND sn.SerialNumber=@ItemMovementSerial)"
            SqlParameters.Add(New SqlClient.SqlParameter("@ItemMovementSerial", SqlDbType.NVarChar, -1) With {.Value = serialNumberValue})
        End If

        Dim alhozmaValue As String = Alhozma.Text.Trim()
        If alhozmaValue <> "" Then
            ' A single input is matched against either column.
            Condition1 &= " AND (a.Alhozma=@ItemMovementBundle OR a.CysarexBarcode=@ItemMovementBundle)"
            SqlParameters.Add(New SqlClient.SqlParameter("@ItemMovementBundle", SqlDbType.NVarChar, -1) With {.Value = alhozmaValue})
        End If

        Dim UnityText As String
        Dim UnityExample As String
        Dim UnityExample1 As String
        UnityText = ""
        UnityExample = ""
        UnityExample1 = ""
        ' In big-unit mode, quantities are divided by the item's largest UnitKmia, and
        ' NULLIF/ISNULL turn a zero factor into 1. Example: KmiaShra 24 with a largest factor of
        ' 12 shows 2.000000.
        If ChReportWithBigUnity.Checked = True Then
            UnityExample = "(SELECT TOP(1) ISNULL(NULLIF(UnitKmia, 0), 1) FROM TblUnity WHERE ItemID=a.ItemID ORDER BY UnitKmia DESC)"
            UnityExample1 = "(SELECT TOP(1) UnitName FROM TblUnity WHERE ItemID=a.ItemID ORDER BY UnitKmia DESC)"

            UnityText = " CAST(a.KmiaShra/" & UnityExample & " AS decimal(28,6)) AS KmiaShra, CAST(a.KmiaPay/" & UnityExample & " AS decimal(28,6)) AS KmiaPay, " & UnityExample1 & " AS UnitName, "
        Else
            ' Otherwise the unit name is the default unit (UnitDefult=1) and quantities stay as
            ' stored.
            UnityText = " (SELECT TOP(1) UnitName FROM TblUnity WHERE ItemID=a.ItemID AND UnitDefult=1) AS UnitName, "
        End If


        Dim CMD As String
        ' The version is captured before any await and compared after each one.
        _searchVersion += 1
        Dim searchVersion As Integer = _searchVersion
        EnsureReportPresentation()
        ' The filter title is taken now but committed only after a successful bind, so a failed
        ' search keeps the previous title.
        Dim appliedReportFilterTitle As String = _reportFilterPresentation.Snapshot()
        reportViewState = SilaReportFilterPresentation.SuspendInputs(ReportFilterLayout, ReportDrawerLayout, PanelControl1)

        Dim ExtendedColumns As String = ""

        Try
            ' Checks whether WasteOfIDNumber exists. If it does, the document type name gets a
            ' suffix for lines that have a waste reference. Any failure in this check falls back
            ' to no suffix, so the report still runs.
            Dim wasteColumnDt As DataTable = Await VelratoReadOnlyDataLoader.GetCachedDataTableAsync("Static.TblFatoraHaraka.WasteOfIDNumber", "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'WasteOfIDNumber') IS NULL THEN 0 ELSE 1 END AS Ready", 30, Threading.CancellationToken.None)
            If wasteColumnDt IsNot Nothing AndAlso wasteColumnDt.Rows.Count = 1 AndAlso OBJ.ToDec(wasteColumnDt.Rows(0)("Ready"), Nothing) = 1D Then
                ExtendedColumns = " + CASE WHEN a.WasteOfIDNumber IS NOT NULL THEN N' - هدر' ELSE N'' END"
            End If
        Catch ex As Exception
            ExtendedColumns = ""
        End Try

        ' Melsavel is a placeholder that RecalculateRunningBalance fills in.
        CMD = " a.*, b.DocumentDate AS DocumentDate, b.DocumentNo AS DocumentNo, " & SilaItemMasterQueryHelper.ItemCardProjectionWithoutImage(OBJ.SQLconn.ConnectionString, "c") & ", " & If(UnityExample = "", "(a.KmiaShra-a.KmiaPay)", "CAST((a.KmiaShra-a.KmiaPay)/" & UnityExample & " AS decimal(28,6))") & " AS ItemHarak, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=b.TreeID) AS TreeName, (SELECT StoreName FROM TblStore WHERE StoreID=a.StoreID) AS StoreName, (SELECT DocumentType FROM TblSheet WHERE SheetID=b.DocumentType) AS FormType_Number, (SELECT SheetName FROM TblSheet WHERE SheetID=b.DocumentType)" & ExtendedColumns & " AS DocumentTypeName, Melsavel=0.000"
        ' ItemHarak in the projection is each line's net quantity (KmiaShra minus KmiaPay), in big
        ' units when that mode is on.
        SQL = " FROM TblFatoraHaraka a JOIN TblFatora b On (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) JOIN TblItem c On a.ItemId= c.ItemID  JOIN TblUnity d On a.UnitID=d.UnitID JOIN TblSheet s ON a.DocumentType=s.SheetID  "
        ' These sheet-type, stop and deletion exclusions are repeated in the opening-balance query
        ' so both queries count the same documents.
        WhereCondition = " WHERE  s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 AND s.DocumentType<>18 AND s.StopFatoraHaraka<>1 AND b.Del<>1 AND a.ItemID=" & OBJ.ToDec(ItemID.Text, Nothing) & " "
        ' Row order from VelratoInventoryValuationOrder drives the running balance computed later.
        Command = "SELECT " & UnityText & CMD & SQL & WhereCondition & Condition & Condition1 & " ORDER BY " & VelratoInventoryValuationOrder.BuildSql(OBJ.SQLconn.ConnectionString, "b", "a")

        Dim dt As DataTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(Command, SqlParameters, 60, Nothing)
        ' Results are discarded if a newer search started or the form was closed during the await.
        If searchVersion <> _searchVersion OrElse IsDisposed Then Exit Sub

        Dim restrictedSession As Boolean = SilaDocumentClassification.IsRestrictedSession()
        If restrictedSession Then
            ' The sums use the same big-unit division as the visible rows, so the appended amounts
            ' are in matching units.
            Dim movementKmiaShraExpression As String = If(UnityExample = "", "a.KmiaShra", "CAST(a.KmiaShra/" & UnityExample & " AS decimal(28,6))")
            Dim movementKmiaPayExpression As String = If(UnityExample = "", "a.KmiaPay", "CAST(a.KmiaPay/" & UnityExample & " AS decimal(28,6))")
            Dim hiddenTotalsCommand As String = "SELECT ISNULL(SUM(KmiaShra),0) AS KmiaShra, ISNULL(SUM(KmiaPay),0) AS KmiaPay FROM (SELECT " & movementKmiaShraExpression & " AS KmiaShra, " & movementKmiaPayExpression & " AS KmiaPay" &
                                               SQL & WhereCondition & Condition & Condition1 & ") t"
            Dim hiddenTotals As DataTable = Await VelratoReadOnlyDataLoader.ExecuteBusinessDataTableAsync(hiddenTotalsCommand, SqlParameters, 60, Nothing)
            If searchVersion <> _searchVersion OrElse IsDisposed Then Exit Sub
            If hiddenTotals.Rows.Count > 0 Then
                SilaClassifiedStatementRows.AppendHiddenAmounts(dt, hiddenTotals.Rows(0), New String() {"KmiaShra", "KmiaPay"}, "DocumentTypeName")
            End If
        End If


        ' HasHaraka checks only for non-deleted movement of the item and ignores every report
        ' filter. UnitKmia here maps NULL to 1, but a zero factor stays zero.
        Command = "SELECT CASE WHEN EXISTS(SELECT TOP(1) a.FatoraID FROM TblFatoraHaraka a JOIN TblFatora b On (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType)  WHERE Del<>1 AND ItemID=" & OBJ.ToDec(ItemID.Text, Nothing) & ") THEN 1 ELSE 0 END AS HasHaraka" &
                  ",(SELECT TOP(1) ISNULL(UnitKmia, 1) FROM TblUnity WHERE ItemID=" & OBJ.ToDec(ItemID.Text, Nothing) & " ORDER BY UnitKmia DESC) AS UnitKmia"
        Dim dt1 As DataTable = Await OBJ.GetDataTableAsync(Command)
        Dim row1 As DataRow = If(dt1 IsNot Nothing AndAlso dt1.Rows.Count > 0, dt1.Rows(0), Nothing)
        Dim Has_Haraka As Boolean = row1 IsNot Nothing AndAlso OBJ.ToDec(row1("HasHaraka"), Nothing) = 1D
        ' Defaults to 0 when no row comes back, which makes the big-unit division below skip.
        Dim dbKmiaValue As Object = If(row1 Is Nothing, 0D, OBJ.ToDec(row1("UnitKmia"), Nothing))


        Dim DateCondition As String = ""
        ' An opening balance is computed only when a from date is set.
        Dim hasFromDate As Boolean = FromDate.EditValue IsNot Nothing AndAlso IsDate(FromDate.EditValue)

        If hasFromDate Then
            ' Strictly earlier than the from date, so movement on that day stays in the listed
            ' rows.
            DateCondition = " AND b.DocumentDate<'" & Format(CDate(FromDate.EditValue), "yyyy-MM-dd") & "' "
        End If
        Dim SearchCmd = "SELECT CAST(ISNULL(SUM(a.KmiaShra),0)-ISNULL(SUM(a.KmiaPay),0) AS decimal(28,6)) AS ItemMelsavel FROM TblFatoraHaraka a JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) JOIN TblSheet s ON a.DocumentType=s.SheetID  WHERE a.ItemID=" & OBJ.ToDec(ItemID.Text, Nothing) & DateCondition & Condition1 & " AND s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 AND s.DocumentType<>18 " &
                            "AND s.StopFatoraHaraka<>1 AND b.Del<>1 "
        Dim restOfItem As Decimal = 0
        If hasFromDate Then
            ' Like the hidden totals, this uses the business loader in restricted sessions.
            Dim Rest1 As DataTable = Await If(restrictedSession, VelratoReadOnlyDataLoader.ExecuteBusinessDataTableAsync(CStr(SearchCmd), SqlParameters, 60, Nothing), VelratoReadOnlyDataLoader.ExecuteDataTableAsync(CStr(SearchCmd), SqlParameters, 60, Nothing))
            If searchVersion <> _searchVersion OrElse IsDisposed Then Exit Sub
            If Rest1.Rows.Count > 0 Then restOfItem = CDec(OBJ.ToDec(Rest1.Rows(0)("ItemMelsavel"), Nothing))
        End If

        If ChReportWithBigUnity.Checked = True Then
            ' Dividing only by a positive factor avoids division by zero. Example: an opening
            ' balance of 30 with a largest factor of 12 becomes 2.5.
            Select Case dbKmiaValue
                Case Is > 0
                    restOfItem /= dbKmiaValue
            End Select
        End If
        If hasFromDate Then
            ' An item with no movement at all and a zero balance gets no opening row.
            If Has_Haraka = True OrElse (restOfItem <> 0) Then
                VelratoInventoryMovementReportHelper.InsertOpeningBalanceRow(dt, restOfItem)
            End If
        End If
        ' Must run after the opening row is inserted so the balance starts from it.
        VelratoInventoryMovementReportHelper.RecalculateRunningBalance(dt)
        BindReportGrid(dt)
        _appliedReportFilterTitle = appliedReportFilterTitle
        _reportFilterPresentation.CommitApplied(appliedReportFilterTitle)

        ' Focuses the last row, which holds the closing running balance.
        If GridView1.RowCount > 0 Then
            Dim LastRowIndex = GridView1.RowCount - 1
            GridView1.FocusedRowHandle = LastRowIndex
            GridView1.SelectRow(LastRowIndex)
        End If
        BtnPrint.Select()
        SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Text & " ]  للصنف: [ " & ItemID.Text & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")

        Catch ex As Exception
            Dim memoryFailure As Exception = ex
            ' Walks the InnerException chain for an OutOfMemoryException at any depth. When one is
            ' found, the user is asked to narrow the date range. Other failures go to the error
            ' details form.
            Do While memoryFailure IsNot Nothing AndAlso Not TypeOf memoryFailure Is OutOfMemoryException
                memoryFailure = memoryFailure.InnerException
            Loop
            If memoryFailure IsNot Nothing Then
                VelratoFailureDiagnostics.Capture(ex, NameOf(FrmItemHaraka) & "." & NameOf(BtnSearch_Click), "", Nothing)
                XtraMessageBox.Show(Me, "حركات هذا الصنف كثيرة جدًا فلم تكمل القراءة. حدّد «من تاريخ/إلى تاريخ» أقصر ثم أعد البحث.",
                                    "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                FrmVelratoErrorDetails.ShowFailureWithSeverity("خطـأ في جلب حـركـة الصنــف.", ex, NameOf(FrmItemHaraka) & "." & NameOf(BtnSearch_Click), Me, "خطـأ في جلب حـركـة الصنــف" & vbCrLf & ex.Message, MessageBoxIcon.Hand, "")
            End If
        End Try
        Finally
            ' Restores the suspended inputs and releases the re-entry guard on every path,
            ' including validation exits and failures.
            reportViewState?.Dispose()
            _reportQueryRunning = False
        End Try

    End Sub


End Class
