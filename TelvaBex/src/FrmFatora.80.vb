' Two asynchronous steps of the invoice form's manufacturing workflow: choosing an output product
' for a batch, and pulling expense lines that newly appear in the database into the on-screen
' expense grid. Both run database reads through Task.Run and, after each await, call
' ManufacturingBatchContextCurrent with the version, connection, invoice and sheet given at the
' start, returning early if the form's context no longer matches. The merge relies on
' _expenseExpected holding the rows as last read, with their RowVersion values.
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports System.Data.SqlClient
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports Newtonsoft.Json
Imports System.Threading.Tasks

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Manufacturing Product Templates"

    ''' <summary>
    ''' Returns Nothing if the context changed, if the dialog closed without an item (ItemID &lt;=
    ''' 0), or if no store was chosen; otherwise it returns an output with store, cost center, sort
    ''' order and pricing mode taken from the form.
    ''' </summary>
    Private Async Function PickManufacturingProductAsync(connection As String, sheet As Long, version As Integer, invoice As Long) As Task(Of SilaManufacturingBatchOutput)

        Dim itemIds As Long() = Await Task.Run(Function() GetManufacturingProductItemIds(connection, sheet))
        If Not ManufacturingBatchContextCurrent(version, connection, invoice, sheet) Then Return Nothing
        Dim itemId As Long
        Using frm As New FrmSearchItem With {
            .AllowedItemIDs = itemIds,
            .DocumentType_Sheet = sheet,
            .AllowFatoraItemGroupSheet = Sheet_AllowFatoraItemGroupSheet <> 0
        }
            ' The sheet's own production store wins when it is positive; otherwise the invoice's
            ' StoreID text is used.
            Dim storeId As Long = If(Sheet_FatoraEntajStoreID > 0, Sheet_FatoraEntajStoreID, CLng(OBJ.ToDec(Me.StoreID.Text)))
            frm.StoreID.Text = storeId.ToString(System.Globalization.CultureInfo.InvariantCulture)
            frm.StoreName.Text = VelratoInvoiceStartupCache.GetStoreName(storeId)
            PlaceItemSearchAtInvoice(frm)
            frm.ShowDialog(Me)
            itemId = frm.ItemID
        End Using
        If itemId <= 0 OrElse Not ManufacturingBatchContextCurrent(version, connection, invoice, sheet) Then Return Nothing
        Dim picked = Await Task.Run(Function() GetManufacturingBatchOutputByItemId(connection, itemId))
        If Not ManufacturingBatchContextCurrent(version, connection, invoice, sheet) Then Return Nothing

        picked.StoreID = If(Sheet_FatoraEntajStoreID > 0, Sheet_FatoraEntajStoreID, CLng(OBJ.ToDec(StoreID.Text)))
        picked.CostCenterID = CLng(OBJ.ToDec(TreeCostID.Text))
        ' SortOrder is the current output count, so the new output goes last; with three outputs
        ' already present it gets 3.
        picked.SortOrder = GetManufacturingBatchOutputs().Count
        picked.UseRelativeValueAllocation = _manufacturingProductsUi.RelativeValue
        ' An estimated unit price is kept only under relative-value allocation; when that mode is
        ' on and no price came with the item, it is read for the item and unit.
        If Not picked.UseRelativeValueAllocation Then picked.EstimatedUnitPrice = Nothing
        If picked.UseRelativeValueAllocation AndAlso Not picked.EstimatedUnitPrice.HasValue Then
            picked.EstimatedUnitPrice = Await Task.Run(Function() SilaManufacturingBatchService.ReadEstimatedUnitPrice(connection, picked.ItemID, picked.UnitID))
            If Not ManufacturingBatchContextCurrent(version, connection, invoice, sheet) Then Return Nothing
        End If
        ' With no store resolved, the user is asked to pick one; if that fails, the pick is
        ' dropped.
        If picked.StoreID <= 0 AndAlso Not PickManufacturingStore(picked) Then Return Nothing
        Return picked

    End Function


#End Region

#Region "Manufacturing Invoice Expense Merge"

    Private Async Function MergeNewManufacturingTemplateExpensesAsync(version As Integer, connection As String, invoice As Long, sheet As Long) As Task

        ' Merging needs both pending edits and a ready snapshot; otherwise nothing is read.
        If Not HasPendingInvoiceExpenseEdits OrElse Not InvoiceExpenseSnapshotReady Then Return
        Dim uiValues As List(Of VelratoInvoiceExpenseLine) = _expenseEntry.CommitLines().Select(Function(line) SilaInvoiceExpenseGridUi.CloneLine(line)).ToList()
        Dim dbBaseline As List(Of VelratoInvoiceExpenseLine) = _expenseExpected.Select(Function(line) SilaInvoiceExpenseGridUi.CloneLine(line)).ToList()
        Dim databaseRows As List(Of VelratoInvoiceExpenseLine) = Await Task.Run(Function() VelratoInvoiceExpenseService.LoadLines(connection, invoice, sheet))
        If Not ManufacturingBatchContextCurrent(version, connection, invoice, sheet) OrElse Not InvoiceExpenseSnapshotReady Then Return
        Dim databaseByExpenseId = databaseRows.ToDictionary(Function(line) line.ExpenseID)
        For Each baselineLine In dbBaseline
            Dim databaseLine As VelratoInvoiceExpenseLine = Nothing
            ' Every baseline line must still exist with a byte-identical RowVersion. A missing
            ' row, a null version on either side or any difference throws before the grid is
            ' touched.
            If Not databaseByExpenseId.TryGetValue(baselineLine.ExpenseID, databaseLine) OrElse
               baselineLine.RowVersion Is Nothing OrElse
               databaseLine.RowVersion Is Nothing OrElse
               Not baselineLine.RowVersion.SequenceEqual(databaseLine.RowVersion) Then
                Throw New DBConcurrencyException("تغيرت مصاريف المذكرة من جلسة أخرى. أعد قراءة المستند قبل الحفظ؛ لم تُستبدل تعديلاتك الحالية.")
            End If
        Next

        Dim uiExistingIds As New HashSet(Of Long)(uiValues.Select(Function(line) line.ExpenseID))
        uiExistingIds.UnionWith(dbBaseline.Select(Function(line) line.ExpenseID))
        ' Only lines whose ExpenseID is neither on screen nor in the baseline are added, so the
        ' user's pending edits and deletions of existing lines are kept.
        Dim merged = databaseRows.Where(Function(line) Not uiExistingIds.Contains(line.ExpenseID)).ToList()

        If merged.Count = 0 Then Return
        ' _expenseUpdating stays set while the grid is rebound and is cleared in Finally even if
        ' binding throws.
        _expenseUpdating = True
        Try
            uiValues.AddRange(merged.Select(Function(line) SilaInvoiceExpenseGridUi.CloneLine(line)))
            _expenseEntry.BindLines(uiValues)
            ' The baseline becomes the full database read, so the next concurrency check compares
            ' against these row versions.
            _expenseExpected = databaseRows.Select(Function(line) SilaInvoiceExpenseGridUi.CloneLine(line)).ToList()
        Finally
            _expenseUpdating = False
        End Try
        ' Totals and allocation are recomputed only when at least one line was added.
        RefreshExpenseTotalsAndAllocation()

    End Function
#End Region

End Class
