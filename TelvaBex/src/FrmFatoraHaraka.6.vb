' Runs the invoice-movement report search. The button handler turns the filter controls into a SQL
' WHERE fragment and builds a column list of lookup subqueries. It adds commission and margin
' apply fragments, plus a manufacturing-coverage join when that feature is active, then loads the
' rows asynchronously and binds them to the grid. A running flag blocks re-entry, and a version
' counter discards results that are stale. Filter inputs are suspended during the query and
' restored in Finally, and the filter snapshot is committed only after a successful bind.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Threading
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting

Partial Public Class FrmFatoraHaraka
    Inherits DevExpress.XtraEditors.XtraForm

#Region "search"
    ''' <summary>
    ''' This is an Async Sub, so exceptions cannot reach a caller; all of them are caught and shown
    ''' by the Catch block.
    ''' </summary>
    Private Async Sub BtnSearch_Click(sender As Object, e As EventArgs) Handles BtnSearch.Click
        ' A click while a query is still in flight is ignored. The flag is cleared in Finally,
        ' including on the early exit below.
        If _reportQueryRunning Then Exit Sub
        _reportQueryRunning = True
        ' Declared outside Try so Finally can end the input suspension whether or not the query
        ' throws.
        Dim filterPresentationBusy As IDisposable = Nothing
        Try
            Dim I As Integer
            If Not TryCaptureDocumentScope(I) Then Exit Sub
            ' Wh grows by appending clauses that begin with " AND ", so it can follow "WHERE 1=1"
            ' in the final SQL.
            Dim Wh = SilaInventoryReportQueryPolicy.MovementAccessFilter("a", "a")
            ' Only the DateRange helpers add parameters here; the other filters are inlined as
            ' numbers from OBJ.ToDec.
            Dim sumParams As New List(Of SqlParameter)()
            ' Zero from ToDec means the cost filter is left out.
            If Not OBJ.ToDec(TreeCostID.Text) = 0 Then
                Wh += " AND TreeCostID=" & OBJ.ToDec(TreeCostID.Text)
            End If
            Wh += SilaDimensionTags.ProjectCondition("a.ProjectID", ProjectID.Text)
            Wh += VelratoBranchScope.ReportFilter("a.BranchID", BranchID.Text)
            ' Selected index 0 restricts results to invoices saved by the current user.
            If FatoraSaarchType.SelectedIndex = 0 Then
                Wh += " AND a.SaveUser=" & User
            End If
            ' Overdue mode applies only when a day count is entered and the box is checked. With
            ' 30 entered, it keeps FatoraType=1 rows whose EstehqaqDate is 30 or more days before
            ' today.
            If Not EstehqaqDay.Text.Trim = "" AndAlso EstehqaqSearch.Checked Then
                Wh += " AND FatoraType=1 AND DATEDIFF(DAY, EstehqaqDate, GETDATE()) >= " & OBJ.ToDec(EstehqaqDay.Text)

                ' The date editors are cleared so the document-date DateRange call below receives
                ' Nothing for both bounds.
                FromDate.EditValue = Nothing
                ToDate.EditValue = Nothing

                ' Shows the DaysOverdue column computed in the select list and reapplies the
                ' column order.
                GridView1.Columns.ColumnByName(colDaysOverdue.Name).Visible = True
                ColumnPlan.ApplyOrder()
            End If
            Wh += SilaInventoryReportQueryPolicy.DateRange(
                "a.DocumentDate", FromDate.EditValue, ToDate.EditValue, sumParams, "@InvoiceDate")
            Wh += SilaInventoryReportQueryPolicy.DateRange(
                "a.DocumentDateSadad", FromDateSada.EditValue, ToDateSada.EditValue, sumParams, "@InvoicePaidDate")
            ' There are three exclusive modes: waiting invoices excluding FatoraType 2, only
            ' FatoraType 2, or every invoice that is not waiting.
            If ChWaitFatoraOnly.IsOn Then
                Wh += " AND a.DocumentWait=1  AND (a.FatoraType IS NULL OR a.FatoraType<>2)"
            ElseIf ChHajezFatoraOnly.IsOn Then
                Wh += " AND a.FatoraType=2"
            Else
                Wh += " AND a.DocumentWait<>1"
            End If
            If Not OBJ.ToDec(TreeID.Text) = 0 Then
                Wh += " AND a.TreeID=" & OBJ.ToDec(TreeID.Text)
            End If
            ' Matches the header store, or any line of the same invoice and document type in
            ' TblFatoraHaraka whose HideRow is not set and whose store matches.
            If Not OBJ.ToDec(StoreID.Text) = 0 Then
                Wh = Wh & " AND (a.StoreID=" & OBJ.ToDec(StoreID.Text) &
                     " OR EXISTS(SELECT 1 FROM TblFatoraHaraka lb WHERE lb.FatoraID=a.FatoraID AND lb.DocumentType=a.DocumentType" &
                     " AND ISNULL(lb.HideRow,0)=0 AND lb.StoreID=" & OBJ.ToDec(StoreID.Text) & "))"
            End If
            ' Index 0 means all types, so the value is shifted down by one: index 1 filters
            ' FatoraType=0 and index 2 filters FatoraType=1.
            If FatoraType.SelectedIndex > 0 Then
                Wh += " AND a.FatoraType=" & OBJ.ToDec(FatoraType.SelectedIndex - 1)
            End If
            ' Both fragments are placed after the JOIN in this order. The margin fragment is given
            ' the invoiceCommission alias, so the commission fragment must come first.
            Dim commissionApply = VelratoInvoiceProfitCalculationService.BuildCommissionApply("a", "invoiceCommission")
            Dim marginApply = VelratoInvoiceProfitCalculationService.BuildInvoiceMarginApply("a", "invoiceProfit", "invoiceCommission")

            ' --- 1. حساب ربح الفاتورة (هامش الربح) ---
            Dim rebahQ As String = "CASE WHEN s.DocumentType IN (1,3) THEN invoiceProfit.TotalMargin ELSE NULL END AS FatoraRebah"

            ' --- 2. حساب نوع السداد (نقداً / رصيد) ---
            Dim sadadTypeQ As String = "(SELECT" &
                    vbCrLf & "    CASE" &
                    vbCrLf & "        WHEN FatoraAlmadfoCard IS NOT NULL AND FatoraAlmadfoCard <> 0" &
                    vbCrLf & "            THEN (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=TreeID_Card)" &
                    vbCrLf & "        WHEN TreeID IS NOT NULL" &
                    vbCrLf & "            THEN N'آجل'" &
                    vbCrLf & "        ELSE N'نقداً'" &
                    vbCrLf & "    END AS PaymentType" &
                    vbCrLf & "FROM TblFatora WHERE Del<>1 AND FatoraID=a.FatoraID AND DocumentType=a.DocumentType" &
                    vbCrLf & ") AS SadadType"
            ' --- 3. الفلترة حسب النوع المحدد ---
            If OBJ.ToDec(SheetID.Text) = 0 Then
                ' Without a chosen sheet, the joined TblSheet's DocumentType is matched against I.
                ' Otherwise the chosen sheet ID is matched against the invoice's own DocumentType.
                Wh += " AND s.DocumentType=" & I
            Else
                Wh += " AND a.DocumentType=" & OBJ.ToDec(SheetID.Text)
            End If
            If Not OBJ.ToDec(TreeID_Mandob.Text) = 0 Then
                Wh += " AND a.TreeID_Mandob=" & OBJ.ToDec(TreeID_Mandob.Text)
            End If
            If Not OBJ.ToDec(ShippingComID.Text) = 0 Then
                Wh += " AND a.ShippingComID=" & OBJ.ToDec(ShippingComID.Text)
            End If
            If Not OBJ.ToDec(GarmetraAmalID.Text) = 0 Then
                Wh += " AND a.GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text)
            End If
            ' The two branches cover both switch states: only rows not marked deleted, or only
            ' deleted rows.
            If Not ShowDeleted.IsOn Then
                Wh += " AND a.Del<>1"
            ElseIf ShowDeleted.IsOn Then
                Wh += " AND a.Del=1"
            End If
            ' The version is captured before awaiting. A result whose captured version is no
            ' longer current is dropped after the await.
            _searchVersion += 1
            Dim searchVersion As Integer = _searchVersion
            EnsureReportPresentation()
            ' The snapshot is taken before querying, so the applied title describes the inputs
            ' this query actually used.
            Dim presentationSnapshot = _reportFilterPresentation.Snapshot()
            ' Listed panels are suspended until filterPresentationBusy is disposed in Finally.
            filterPresentationBusy = SilaReportFilterPresentation.SuspendInputs(New Control() {ReportFilterLayout, ReportDrawerLayout, PanelControl1})
            Dim mandobQemaQ As String = "invoiceCommission.TotalBaseQema AS MandobQema"
            ' بناء قوائم الأعمدة بشكل سطري (Flat Structure)
            Dim sqlColumns As String = String.Join(", ", New String() {
                       "a.FatoraID", "a.IDNumber", "a.DocumentNo", "a.DocumentType", "a.DocumentDate",
                       "a.DocumentDateTaslem", "a.EstehqaqDate", "a.DocumentDateSadad", "a.TreeID", "a.TreeID_2",
                       "a.TreeCostID", "a.GarmetraAmalID", "a.FatoraSarType", "a.FatoraType",
                       "a.FatoraPrinted", "a.DocumentWait",
                       "a.FatoraTotal", "a.FatoraAlkhasm", "a.FatoraAlsafy", "a.FatoraAlmadfo", "a.FatoraAlbaqy",
                       "a.CurrFatoraTotal", "a.CurrFatoraAlkhasm", "a.CurrFatoraAlsafy", "a.CurrFatoraAlmadfo", "a.CurrFatoraAlbaqy",
                       "a.CurrID", "a.CurrSarf", "a.StoreID", "a.FromStoreID", "a.ToStoreID",
                       "a.TreeID_Mandob", "a.ShippingComID", "a.TreeID_Card",
                       "a.FatoraAlmadfoCard", "a.CurrFatoraAlmadfoCard",
                       "a.FatoraGarmetraPayShraID", "a.FatoraNote", "a.FatoraDetailsNote", "a.Note",
                       "a.FatoraGridNote", "a.SaveUser", "a.SaveDate", "a.SaveTime",
                       "a.EditUser", "a.DeleteUser", "a.Del",
                       "a.ShippingCustomerName", "a.ShippingCustomerMobile",
                        "a.ShippingAdress", "a.ShippingItemDetails",
                        "a.ShippingKmia", "a.ShippingRajaa", "a.ShippingNote"
                   })
            ' Display names come from correlated subqueries. The ISNULL ones yield an empty string
            ' when the lookup row is missing; the others yield NULL. DocumentDateTime adds
            ' SaveTime's seconds to DocumentDate, so 09:30:00 adds 34200 seconds. DaysOverdue is
            ' negative once EstehqaqDate has passed.
            Dim finalColumns As String = String.Join(", ", New String() {
                       sqlColumns,
                       "(SELECT SheetName FROM TblSheet WHERE SheetID=a.DocumentType) AS DocumentTypeName",
                       "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName",
                       "(SELECT UserName FROM TblUser WHERE UserNo=a.SaveUser) AS UserName",
                       "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_Mandob) AS TreeName_Mandob",
                       "(SELECT ShippingComName FROM TblShippingCompany WHERE ShippingComID=a.ShippingComID) AS ShippingComName",
                       "ISNULL((SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID), N'') AS CurrName",
                       "ISNULL((SELECT StoreName FROM TblStore WHERE StoreID=a.StoreID), N'') AS StoreName",
                       "ISNULL((SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID), N'') AS TreeCostName",
                       "ISNULL((SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_Card), N'') AS CardTreeName",
                       "DATEADD(SECOND, DATEDIFF(SECOND, 0, a.SaveTime), CAST(a.DocumentDate AS DATETIME)) AS DocumentDateTime",
                       "DATEDIFF(DAY, GETDATE(), EstehqaqDate) AS DaysOverdue",
                       sadadTypeQ,
                       rebahQ,
                       mandobQemaQ
                   })
            ' Project and branch names are selected only when those dimensions are visible.
            If SilaReportDimensions.ProjectsVisible() Then
                finalColumns += ", (SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName"
            End If
            If SilaReportDimensions.BranchesVisible() Then
                finalColumns += ", (SELECT BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName"
            End If

            ' Coverage columns and their join are added only when a manufacturing selection is
            ' active and the link table exists. The existence check is cached under a fixed key.
            Dim manufacturingLoad As Boolean = VelratoManufacturingDemandGridSupport.SelectionActive()
            Dim coverageJoin As String = ""
            If manufacturingLoad Then
                Try
                    Dim q = Await VelratoReadOnlyDataLoader.GetCachedDataTableAsync(
                        "Static.TblManufacturingDemandLink.Exists",
                        "SELECT CASE WHEN OBJECT_ID(N'dbo.TblManufacturingDemandLink',N'U') IS NULL THEN 0 ELSE 1 END AS Ready",
                        30, CancellationToken.None)
                    ' Coverage is enabled only when the check returns exactly one row with Ready
                    ' equal to 1.
                    If q IsNot Nothing AndAlso q.Rows.Count = 1 AndAlso OBJ.ToDec(q.Rows(0)("Ready")) = 1D Then
                        finalColumns += VelratoManufacturingDemandGridSupport.InvoiceCoverageColumnsSql()
                        coverageJoin = VelratoManufacturingDemandGridSupport.InvoiceCoverageJoinSql("a")
                    End If
                Catch
                    coverageJoin = ""
                End Try
            End If

            ' Assembly order matters: the columns come first, then TblFatora joined to TblSheet,
            ' the commission, margin and coverage fragments, and finally the WHERE. ORDER BY is
            ' added only in reference mode, so otherwise the row order is unspecified.
            Dim tOsama As DataTable =
                Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(
                    "SELECT " & finalColumns &
                    " FROM TblFatora a JOIN TblSheet s ON a.DocumentType=s.SheetID " &
                    commissionApply &
                    marginApply &
                    coverageJoin &
                    " WHERE 1=1 " & Wh &
                    If(SilaReferenceMode.Active, " ORDER BY a.IDNumber", ""), sumParams, 60, Nothing)
            ' Stops without binding if a newer search started or the form was closed during the
            ' await.
            If searchVersion <> _searchVersion OrElse IsDisposed Then Exit Sub
            If manufacturingLoad Then
                ' Status is applied to the table before binding so the grid shows it immediately.
                VelratoManufacturingDemandGridSupport.ApplyInvoiceStatus(tOsama)
            End If
            BindReportGrid(tOsama)
            If manufacturingLoad Then
                ShowManufacturingNote(VelratoManufacturingDemandGridSupport.LastManufacturedLine(tOsama))
            End If
            ' Runs only after a successful bind. On an exception, the previously applied filter
            ' title remains.
            _appliedReportFilterTitle = presentationSnapshot
            _reportFilterPresentation.CommitApplied(presentationSnapshot)
            BtnPrint.Select()
            ' Records the report view in the user history together with the form caption and the
            ' current time.
            SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Text & " ]  عند الساعة: " & Now() & " ")
        Catch ex As Exception
            ' Any failure in building or running the query ends here. The grid keeps its previous
            ' contents.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطـأ في جلب حـركـة الفواتير.", ex, "FrmFatoraHaraka.BtnSearch_Click", Me, "خطـأ في جلب حـركـة الفواتير" & vbCrLf & ex.Message, MessageBoxIcon.Error, "")
        Finally
            ' Restores the suspended inputs and allows the next search, on success, failure or
            ' early exit.
            If filterPresentationBusy IsNot Nothing Then filterPresentationBusy.Dispose()
            _reportQueryRunning = False
        End Try
    End Sub
#End Region

End Class
