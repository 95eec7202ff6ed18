' Merges freshly read invoice lines into the DataTable bound to GridControl1, either appending
' rows with new IDNumber values or overwriting one existing row, and pushes a totals table into
' the summary text boxes, deriving the net amount, discount percentage and exchange-rate-scaled
' values. Grid edits run between BeginDataUpdate and EndDataUpdate with IsBindingGrid set to True.
' Totals are written inside a BeginProgrammaticUpdate scope with SkipFatoraSummaryTextChanged
' raised. An asynchronous totals read is applied only while its FatoraGridReadState still matches
' PendingFatoraGridRead, the request version, invoice, document type and connection. Further
' helpers clear the screen before a load, reset the item entry fields and fill the unit,
' expiry-date and account lookups.
Imports System.Diagnostics.CodeAnalysis
Imports System.Threading.Tasks
Imports System.ComponentModel
Imports DevExpress.XtraPrinting
Imports System.Globalization

Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Layout
Imports ExcelDataReader
Imports DevExpress.Utils.Frames
Imports DevExpress.XtraEditors.Filtering

Imports Newtonsoft.Json
Imports DevExpress.XtraBars
Imports System.Runtime.CompilerServices
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting.Drawing
Imports System.Reflection
Imports System.Drawing.Design
Imports DevExpress.XtraSpreadsheet.Menu

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns the largest IDNumber among the rows it actually appended, or 0 when nothing was
    ''' appended or the grid has no DataTable with an IDNumber column. For example, incoming IDs 5,
    ''' 9 and 7 with 9 already in the grid append 5 and 7 and return 7.
    ''' </summary>
    Private Function TryAppendGridRows(NewRowsDT As DataTable) As Long
        If NewRowsDT Is Nothing OrElse NewRowsDT.Rows.Count = 0 Then Return 0

        Dim GridDT As DataTable = TryCast(GridControl1.DataSource, DataTable)
        If GridDT Is Nothing OrElse Not GridDT.Columns.Contains("IDNumber") Then Return 0

        Dim addedBiggestIDNumber As Long = 0
        GridView1.BeginDataUpdate()
        GridControl1.SuspendLayout()
        IsBindingGrid = True
        Try
            For Each ExpenseRow As DataRow In NewRowsDT.Rows
                Dim ExpenseIDNumber As Long = OBJ.ToDec(ExpenseRow("IDNumber"))
                ' An ID already in the grid is skipped, so repeated calls with overlapping rows
                ' add no duplicates. The invariant culture keeps the number in plain digits inside
                ' the filter expression.
                If GridDT.Select("IDNumber=" & ExpenseIDNumber.ToString(Globalization.CultureInfo.InvariantCulture)).Length > 0 Then
                    Continue For
                End If

                Dim FatoraExpenseRow As DataRow = GridDT.NewRow()
                CopyGridRowValues(FatoraExpenseRow, ExpenseRow)

                ' GridIndex is set to the row count before the add plus one, so a grid holding 4
                ' rows gives the new row 5. CopyGridRowValues skips this column, so it is written
                ' here instead, with read-only temporarily lifted and the value converted to the
                ' column's own type.
                If GridDT.Columns.Contains("GridIndex") Then
                    Dim GridIndexColumn As DataColumn = GridDT.Columns("GridIndex")
                    Dim OldIndexReadOnly As Boolean = GridIndexColumn.ReadOnly
                    If OldIndexReadOnly Then GridIndexColumn.ReadOnly = False
                    FatoraExpenseRow(GridIndexColumn) = Convert.ChangeType(GridDT.Rows.Count + 1, GridIndexColumn.DataType, Globalization.CultureInfo.InvariantCulture)
                    If OldIndexReadOnly Then GridIndexColumn.ReadOnly = True
                End If

                GridDT.Rows.Add(FatoraExpenseRow)
                ' AcceptChanges marks the appended row Unchanged rather than Added, so it does not
                ' appear among the table's pending changes.
                FatoraExpenseRow.AcceptChanges()
                If ExpenseIDNumber > addedBiggestIDNumber Then
                    addedBiggestIDNumber = ExpenseIDNumber
                End If
            Next
        Finally
            IsBindingGrid = False
            GridControl1.ResumeLayout()
            GridView1.EndDataUpdate()
        End Try

        Return addedBiggestIDNumber
    End Function

    ''' <summary>
    ''' Both branches build the same query. Only an integrated expense document with a positive ID
    ''' goes through the snapshot-aware read, which also receives the ID and document type.
    ''' </summary>
    Private Function GetFillGridTotalsDataAsync(Query As String, TempFatoraID As Long, TempDocumentType As Integer) As Task(Of DataTable)
        If IsIntegratedExpenseDocument AndAlso TempFatoraID > 0 Then
            Return ReadInvoiceTotalsWithSnapshotAsync(BuildFillGridTotalsQuery(Query, TempFatoraID, TempDocumentType), TempFatoraID, TempDocumentType)
        End If
        Return GetInvoiceDisplayTotalsAsync(BuildFillGridTotalsQuery(Query, TempFatoraID, TempDocumentType))
    End Function

    ''' <summary>
    ''' Copies values by matching column name and leaves target-only columns untouched. GridIndex is
    ''' skipped so the target keeps its position, and computed (Expression) columns are skipped
    ''' because they cannot be assigned. Read-only target columns are unlocked just for the
    ''' assignment and relocked in the Finally.
    ''' </summary>
    Private Shared Sub CopyGridRowValues(TargetRow As DataRow, SourceRow As DataRow)
        If TargetRow Is Nothing OrElse SourceRow Is Nothing Then Return

        Dim TargetTable As DataTable = TargetRow.Table
        If TargetTable Is Nothing Then Return

        For Each ColumnSource As DataColumn In SourceRow.Table.Columns
            If String.Equals(ColumnSource.ColumnName, "GridIndex", StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If
            If Not TargetTable.Columns.Contains(ColumnSource.ColumnName) Then Continue For

            Dim TargetColumn As DataColumn = TargetTable.Columns(ColumnSource.ColumnName)
            If Not String.IsNullOrEmpty(TargetColumn.Expression) Then
                Continue For
            End If

            Dim OldReadOnly As Boolean = TargetColumn.ReadOnly
            Try
                If OldReadOnly Then TargetColumn.ReadOnly = False
                TargetRow(TargetColumn) = SourceRow(ColumnSource)
            Finally
                If OldReadOnly Then TargetColumn.ReadOnly = True
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Overwrites the first grid row whose IDNumber matches with the values of the first source
    ''' row. Returns False without touching the grid when either table is empty, the grid has no
    ''' IDNumber column or no row matches.
    ''' </summary>
    Private Function TryApplyGridSingleRow(GridRowDT As DataTable, TempIDNumber As Long) As Boolean
        If GridRowDT Is Nothing OrElse GridRowDT.Rows.Count = 0 Then Return False

        Dim GridDT As DataTable = TryCast(GridControl1.DataSource, DataTable)
        If GridDT Is Nothing OrElse GridDT.Rows.Count = 0 OrElse Not GridDT.Columns.Contains("IDNumber") Then
            Return False
        End If

        Dim TargetDataRow As DataRow = Nothing
        For Each DR As DataRow In GridDT.Rows
            ' Both sides go through ToDec, so the comparison is by numeric value whatever type the
            ' IDNumber column holds.
            If OBJ.ToDec(DR("IDNumber")) = OBJ.ToDec(TempIDNumber) Then
                TargetDataRow = DR
                Exit For
            End If
        Next
        If TargetDataRow Is Nothing Then Return False

        GridView1.BeginDataUpdate()
        GridControl1.SuspendLayout()
        IsBindingGrid = True
        Try
            Dim SourceDataRow As DataRow = GridRowDT.Rows(0)
            CopyGridRowValues(TargetDataRow, SourceDataRow)

            ' LocateByValue gives a negative handle when the row is not present in the view, for
            ' example when a filter hides it. The code then falls back to refreshing all data
            ' instead of a single row.
            Dim RowHandle As Integer = GridView1.LocateByValue("IDNumber", TempIDNumber)
            If RowHandle >= 0 Then
                GridView1.RefreshRow(RowHandle)
            Else
                GridView1.RefreshData()
            End If
        Finally
            IsBindingGrid = False
            GridControl1.ResumeLayout()
            GridView1.EndDataUpdate()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Uses only the first row of the totals table, and FatoraTotalMasrof is optional. Order
    ''' matters: the raw totals are written first, then the saved discount percentage is restored
    ''' from the Tag, and then the derived summary fields are recomputed from those values. The
    ''' manufacturing and expense refreshes run after the programmatic scope has closed.
    ''' </summary>
    Private Sub ApplyFatoraTotals(TotalsDT As DataTable)
        If TotalsDT Is Nothing OrElse TotalsDT.Rows.Count = 0 Then Return

        Dim totals As DataRow = TotalsDT.Rows(0)
        Using ProgrammaticUpdateScope = BeginProgrammaticUpdate(False)
            SkipFatoraSummaryTextChanged = True
            Try
                CurrFatoraTotal.Text = OBJ.ToDec(totals("FatoraTotal"), "n3")
                FatoraTotalCost.Text = OBJ.ToDec(totals("FatoraTotalCost"), "n3")
                If totals.Table.Columns.Contains("FatoraTotalMasrof") Then
                    FatoraTotalMasrof.Text = OBJ.ToDec(totals("FatoraTotalMasrof"), "n3")
                End If
                FatoraPCs.Text = OBJ.ToDec(totals("TotalPCs"), "0.000")
                FatoraItemCount.Text = OBJ.ToDec(totals("ItemCount"), "0.000")
                CurrAlkhasmNisba.Text = CurrAlkhasmNisba.Tag

                If OBJ.ToDec(CurrAlkhasmNisba.Tag) <> 0 Then
                    AlkhasmNisba_DoubleClick(Nothing, Nothing)
                End If
                UpdateFatoraSummaryFieldsFromCurrentValues()
            Finally
                SkipFatoraSummaryTextChanged = False
            End Try
        End Using

        RefreshManufacturingEditState()
        RefreshInvoiceExpenseUi()
        If IsManufacturingBatchUiActive Then
            ' With the fast grid-move path and a created handle, the cost preview is deferred
            ' through the message queue. Otherwise it runs immediately.
            If _gridMoveFastPath AndAlso IsHandleCreated Then
                QueueManufacturingBatchCostPreview()
            Else
                RefreshManufacturingBatchCostPreview()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Coalesces requests so at most one cost preview is pending at a time. The flag is cleared at
    ''' the start of the callback so a later request can queue again, and the callback does nothing
    ''' once the form is disposed or the batch UI is no longer active.
    ''' </summary>
    Private Sub QueueManufacturingBatchCostPreview()
        If _manufacturingCostPreviewQueued Then Return
        _manufacturingCostPreviewQueued = True

        BeginInvoke(New MethodInvoker(
            Sub()
                _manufacturingCostPreviewQueued = False
                If IsDisposed OrElse Disposing OrElse Not IsManufacturingBatchUiActive Then Return
                RefreshManufacturingBatchCostPreview()
            End Sub))
    End Sub

    ''' <summary>
    ''' Works from the currency fields and the exchange rate in CurrSarf. With total 200 and
    ''' discount 20, the net is 180 and the percentage is 20/200*100 = "10 %". With a rate of 3.5
    ''' the local fields become 700, 70 and 630. A zero discount makes the net equal the total with
    ''' "0 %". A zero total with a nonzero discount leaves the percentage text unchanged rather than
    ''' dividing by zero.
    ''' </summary>
    Private Sub UpdateFatoraSummaryFieldsFromCurrentValues()
        If OBJ.ToDec(CurrFatoraAlkhasm.Text) = 0 Then
            CurrFatoraAlsafy.Text = OBJ.ToDec(CurrFatoraTotal.Text, "n3")
            CurrAlkhasmNisba.Text = "0 %"
        Else
            CurrFatoraAlsafy.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraTotal.Text) - OBJ.ToDec(CurrFatoraAlkhasm.Text), "n3")
            If OBJ.ToDec(CurrFatoraTotal.Text) <> 0 Then
                CurrAlkhasmNisba.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlkhasm.Text) / OBJ.ToDec(CurrFatoraTotal.Text)) * 100 & " " & "%"
            End If
        End If
        FatoraTotal.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraTotal.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
        FatoraAlkhasm.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlkhasm.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
        FatoraAlsafy.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlsafy.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
        ' When the scaled net is zero, both paid amounts are reset to "0.000" before they are
        ' scaled below, so their local values also become zero. The remaining amount is only
        ' scaled here, not recalculated.
        If OBJ.ToDec(FatoraAlsafy.Text) = 0 Then
            CurrFatoraAlmadfo.Text = "0.000"
            CurrFatoraAlmadfoCard.Text = "0.000"
        End If
        FatoraAlmadfoCard.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlmadfoCard.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
        FatoraAlmadfo.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlmadfo.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
        FatoraAlbaqy.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlbaqy.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
    End Sub

    ''' <summary>
    ''' A read counts as current only if it is still the pending read object and carries the latest
    ''' request version. It must also match the invoice ID on screen, the sheet document type and
    ''' the exact connection string, and the form must not be disposed. Any stale result fails this
    ''' test.
    ''' </summary>
    Private Function IsCurrentFatoraGridRead(read As FatoraGridReadState) As Boolean
        Return read IsNot Nothing AndAlso ReferenceEquals(read, PendingFatoraGridRead) AndAlso
            Not IsDisposed AndAlso Not Disposing AndAlso
            read.Version = FillGridRequestVersion AndAlso
            OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing AndAlso
            read.FatoraID = OBJ.ToDec(FatoraID.Text) AndAlso
            read.DocumentType = DocumentType_Sheet AndAlso
            String.Equals(read.ConnectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Stale or already-applied reads return silently, while an empty totals table throws so the
    ''' caller's error path reports it. TotalsApplied is set only after both apply steps succeed, so
    ''' a failure leaves it False.
    ''' </summary>
    Private Sub ApplyFatoraTotalsForRead(read As FatoraGridReadState, totals As DataTable)
        If Not IsCurrentFatoraGridRead(read) OrElse read.TotalsApplied Then Return
        If totals Is Nothing OrElse totals.Rows.Count = 0 Then
            Throw New InvalidOperationException("لم تصل مجاميع الفاتورة.")
        End If

        ApplyFatoraTotals(totals)
        ApplyInvoiceSnapshotRead(totals, read.ConnectionString, read.FatoraID, read.DocumentType)
        read.TotalsApplied = True
    End Sub

    Private Sub ReportFatoraGridReadFailure(read As FatoraGridReadState, ex As Exception)
        If IsDisposed OrElse Disposing Then Return

        ' Calls from a worker thread are re-posted to the UI thread before any check or dialog
        ' runs.
        If IsHandleCreated AndAlso InvokeRequired Then
            BeginInvoke(New Action(Sub() ReportFatoraGridReadFailure(read, ex)))
            Return
        End If

        ' Reports at most once per read, and only for the read that is still current.
        If Not IsCurrentFatoraGridRead(read) OrElse read.FailureReported Then Return
        read.FailureReported = True
        FrmVelratoErrorDetails.ShowFailure("تعذر تحديث إجمالي الفاتورة. أعد تحميل الفاتورة قبل الحفظ، أو انسخ تفاصيل المشكلة لمراجعتها.", ex, "Invoice.DisplayRead", Me, "", "")
    End Sub

    ''' <summary>
    ''' Returns True when no current read is pending or its totals are already on screen. Otherwise
    ''' it waits synchronously for the totals: the dedicated totals task when present, or else table
    ''' index 1 of the rows read. It returns False after reporting any failure.
    ''' </summary>
    Private Function EnsurePendingFatoraTotalsBeforeSave() As Boolean
        Dim read = PendingFatoraGridRead
        If Not IsCurrentFatoraGridRead(read) OrElse read.TotalsApplied Then Return True

        Try
            If read.TotalsRead IsNot Nothing Then
                ApplyFatoraTotalsForRead(read, read.TotalsRead.GetAwaiter().GetResult())
            ElseIf read.RowsRead IsNot Nothing Then
                ApplyFatoraTotalsForRead(read, read.RowsRead.GetAwaiter().GetResult().Tables(1))
            Else
                Throw New InvalidOperationException("لم تبدأ قراءة مجاميع الفاتورة.")
            End If
            Return read.TotalsApplied
        Catch ex As Exception
            ReportFatoraGridReadFailure(read, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Forwards to FillGridCore with 0 and False for the two trailing arguments it does not expose.
    ''' </summary>
    Sub FillGrid(Optional Query As String = "", Optional focusedRowIDNumber As Integer = -1, Optional FastEditMode As Boolean = False, Optional RefreshMode As FatoraGridRefreshMode = FatoraGridRefreshMode.Full)
        FillGridCore(Query, focusedRowIDNumber, FastEditMode, RefreshMode, 0, False)
    End Sub

    ''' <summary>
    ''' The first query reads header data for the document: the discount percentage and the account
    ''' and cost-center names. The second loads its lines, joined with item, category, taxonomy and
    ''' unit data, into GridControl3, and the select button is then hidden.
    ''' </summary>
    Public Sub Get_FatoraMardod(ByVal TempFatoraID As Long, ByVal TempDocumentType_Sheet As Long)
        Dim Query As String = "SELECT ((CurrFatoraAlkhasm/CurrFatoraTotal)*100) AS CurrAlkhasmNisba, TreeID, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.FromTreeCostID) AS FromTreeCostName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.ToTreeCostID) AS ToTreeCostName FROM TblFatora a  WHERE FatoraID=" & TempFatoraID & "  AND DocumentType=" & TempDocumentType_Sheet & " "
        ERR = OBJ.GetDataRowByQuery(Query, Me)
        AlkhasmNisba_DoubleClick(Nothing, Nothing) 'لحدث لاضهار نسبة الخصم 
        Query = "SELECT ISNULL(b.ItemName, c.ItemName) AS ItemName, b.IDNumber AS GridIndex, b.IDNumber, FORMAT(b.SlahiaDate, 'yyyy-MM-dd') AS SlahiaDate, * FROM TblFatora a JOIN TblFatoraHaraka b ON ( a.FatoraID=b.FatoraID AND b.DocumentType=" & TempDocumentType_Sheet & " ) JOIN TblItem c ON b.ItemID=c.ItemID LEFT JOIN TblItemCategory cat ON cat.CategoryID=c.ItemCategoryID LEFT JOIN ViewItemCategoryPath categoryPath ON categoryPath.CategoryID=c.ItemCategoryID LEFT JOIN TblItemLegacyTaxonomy legacy ON legacy.ItemID=c.ItemID JOIN TblUnity d ON b.UnitID=d.UnitID WHERE a.Del<>1 AND a.FatoraID=" & TempFatoraID & "  AND  a.DocumentType=" & TempDocumentType_Sheet
        OBJ.FillDataGrid(GridControl3, Query, False)
        BtnSelectMardodFatora.Visible = False
    End Sub

    ''' <summary>
    ''' Incrementing _shortcutDocumentVersion first lets work tied to the previous document be told
    ''' apart. Every reset runs inside a programmatic update scope, captions are restored from their
    ''' Tag values, and is_Dirty is cleared last so the clearing itself does not leave the form
    ''' marked as changed.
    ''' </summary>
    Private Sub ClearFatoraScreenForLoad()
        _shortcutDocumentVersion += 1

        Using ProgrammaticUpdateScope = BeginProgrammaticUpdate(False)
            OBJ.ClearControls(Me, "CLEAR")
            HasMarbleDetails.Text = "0"
            ResetInvoiceExpenseView()
            ResetManufacturingBatchUi()
            GridView1.ClearColumnsFilter()
            GridView1.ClearFindFilter()
            GridView1.ClearGrouping()
            GridView1.ClearSorting()
            CurrAlkhasmNisba.Tag = ""
            GridControl1.DataSource = Nothing
            GridControl3.DataSource = Nothing
            ClearItemDetails(True)
            BtnSelectMardodFatora.BringToFront()
            BtnSelectMardodFatora.Visible = True
            XtraTabPageMardodat.Text = XtraTabPageMardodat.Tag
            DocumentType.Text = DocumentType_Sheet
            BtnFatoraDon.Enabled = True
            BtnDocumentWait.Enabled = True
            BtnDelete.Enabled = True
            BtnSaveAsFinalFatora.Enabled = True
            HideProformaConversionUi()

            BtnWaithigFatoraMesg.Visible = False
            DeletedDocumentLable.Visible = False
            DonDocumentLable.Visible = False
            is_Dirty = False
        End Using
    End Sub

    ''' <summary>
    ''' Resets the item entry controls, the detail grids and the serial selection cache. Passing
    ''' anything other than False stops after the reset, without moving focus to the barcode box.
    ''' </summary>
    Sub ClearItemDetails(Optional SetFocusIsTxtBarcode As Object = False)
        GridView1.ClearColumnsFilter()
        GridView1.ClearFindFilter()
        GridView1.ClearGrouping()
        GridView1.ClearSorting()
        ItemBarcode.ReadOnly = False
        FormLoadOk = False
        ItemID.Text = ""
        ItemBarcode.Text = ""
        ItemName.Text = ""
        UnitID.Text = ""
        UnitName.Text = ""
        UnitKmia.Text = ""
        FatoraKmia.Text = ""
        Kmia.Text = ""
        CurrSar.Text = ""
        ItemCost.Text = ""
        Sum.Text = ""
        SlahiaDate.Text = ""
        ItemSar.Text = ""
        ItemSarJ.Text = ""
        ItemSarJJ.Text = ""
        ResetMaxUnitCache()
        MaxUnitKmia.Text = ""
        Altol.Text = ""
        Alard.Text = ""
        Alertefa.Text = ""
        Aladad.Text = ""
        CysarexBarcodeID.Text = ""
        CysarexBarcode.Text = ""

        LblMaxUnity.Text = LblMaxUnity.Tag
        UnitName.Enabled = True
        FatoraKmia.Enabled = True
        GroupSar.Text = GroupSar.Tag
        ChSkipAddKmia.Checked = False

        GridControl2.DataSource = Nothing
        GridControl4.DataSource = Nothing
        GridControl5.DataSource = Nothing

        InvalidateSerialSelectionCache(True)

        GridView1_SelectionChanged(Nothing, Nothing)
        ' Me.Select runs before the barcode box is focused, per the note below.
        If Not SetFocusIsTxtBarcode = False Then Return
        Me.Select() ' عشان الغاء حفظ وانشاء جديد  لكن في مشكلة لما يغير رابركود يتفكك صفوف الشبكة
        If Sheet_ChFatoraLiveEnter = 1 Then
            ItemBarcode.Text = ""
            ItemBarcode.Select()
        Else
            ItemBarcode.Text = ""
            ItemBarcode.Select()
        End If
        ' A failure to close the wait form is ignored.
        Try
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Lists only the non-default units of the current item. Query is appended after the WHERE
    ''' conditions, so it must begin with AND or be empty.
    ''' </summary>
    Sub FillUnity(Optional Query As String = "")
        Dim DT As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT * FROM TblUnity WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " AND ( UnitDefult IS NULL OR UnitDefult=0) " & Query, InvoiceMinimumRowHeight)
        GridControl2.DataSource = DT
    End Sub

    ''' <summary>
    ''' Sums SlahiaMelsavel per store and expiry date for the current item, ordered by date. Query
    ''' is inserted before the GROUP BY and must begin with AND or be empty.
    ''' </summary>
    Sub FillSlahiaDate(Optional Query As String = "")
        Dim DT As DataTable
        DT = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT SlahiaDate, (SELECT StoreName FROM TblStore WHERE StoreID=a.StoreID) AS SlahiaStoreName, SUM(SlahiaMelsavel) AS SlahiaMelsavel  FROM TblSlahiaDate a WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " " & Query & " GROUP BY StoreID, SlahiaDate ORDER BY SlahiaDate ", InvoiceMinimumRowHeight)
        GridControl4.DataSource = DT
    End Sub

    ''' <summary>
    ''' Returns Nothing for ID 0 or when no row comes back. The mobile number loses a leading zero
    ''' and gets ContCode in front, so ContCode "44" with MobileNo "0123" gives "44123". OUTER APPLY
    ''' keeps the account even without a customer group, leaving the group columns null. When
    ''' several groups are linked, the one with the highest CustomerGroupID is used.
    ''' </summary>
    Private Function GetFatoraTreeInfoRow(selectedTreeID As Long) As DataRow
        If selectedTreeID = 0 Then Return Nothing

        Dim treeInfoDT As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable("
            SELECT TOP(1)
                (CONVERT(nvarchar, t.TreeNum) + N'-' + t.TreeName) AS TreeDisplayName,
                ISNULL(t.ContCode, N'') + CASE
                    WHEN LEFT(ISNULL(t.MobileNo, N''), 1) = '0' THEN SUBSTRING(ISNULL(t.MobileNo, N''), 2, LEN(ISNULL(t.MobileNo, N'')) - 1)
                    ELSE ISNULL(t.MobileNo, N'')
                END AS MobileNo,
                t.TreeAddress,
                t.TreeMelsavel,
                cg.CustomerGroupID,
                cg.FatoraSarType,
                cg.FatoraAddSarNisba,
                cg.CustomerEstehqaqDay,
                cg.CustomerMaxMelsavel
            FROM TblTree t
            OUTER APPLY (
                SELECT TOP(1) g.*
                FROM TblCustomerGroupTree gt
                JOIN TblCustomerGroup g ON gt.CustomerGroupID = g.CustomerGroupID
                WHERE gt.TreeID = t.TreeID  
                ORDER BY gt.CustomerGroupID DESC
            ) cg
            WHERE t.TreeID=" & OBJ.ToDec(selectedTreeID), InvoiceMinimumRowHeight)


        If treeInfoDT Is Nothing OrElse treeInfoDT.Rows.Count = 0 Then Return Nothing
        Return treeInfoDT.Rows(0)
    End Function

End Class
