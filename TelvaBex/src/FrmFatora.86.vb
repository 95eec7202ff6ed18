' Turns an invoice grid row into a marble group draft and moves the focused invoice line.
' Dimensions come from the row's measurements unless all are zero and the row has a barcode, in
' which case they are loaded in the background. The result is discarded if
' `_shortcutDocumentVersion` changed or the form closed meanwhile. Moving a line may first reload
' the grid, with `_invoiceOrderReading` blocking re-entry.
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Newtonsoft.Json
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraWaitForm

Partial Public Class FrmFatora
    Inherits XtraForm


    Private Async Function BuildNewMarbleDraftAsync(ByVal service As SilaMarbleFactoryService, ByVal invoice As Long, ByVal sheet As Long, ByVal row As DataRow, ByVal guard As Action, ByVal version As Long) As Task(Of VelratoMarbleGroupDraft)
        ' PieceCount starts at 1 and is replaced by Aladad only when that value is positive.
        Dim dr As VelratoMarbleGroupDraft = New VelratoMarbleGroupDraft With {.FatoraID = invoice, .SheetID = sheet, .PieceCount = 1D}
        dr.MaterialLineID = CLng(OBJ.ToDec(row("IDNumber")))
        dr.ParcelReference = If(row.IsNull("Alhozma"), String.Empty, Convert.ToString(row("Alhozma")))
        dr.SourceBarcodeID = OBJ.ToDec(row("CysarexBarcodeID"))
        Dim qtyVal = If(row.Table.Columns.Contains("Aladad"), OBJ.ToDec(row("Aladad")), 0D)

        ' Barcode rows convert stored metres directly, while other rows derive length and width
        ' from the line values, quantity and FatoraKmia.
        If dr.SourceBarcodeID > 0 Then
            dr.LengthCm = LineMetresToCentimetres(row, "Altol")
            dr.WidthCm = LineMetresToCentimetres(row, "Alard")
        Else
            Dim liveInvoiceValue = Function(columnName As String) CDec(OBJ.ToDec(row(columnName)))
            Dim measure = VelratoMarbleMath.InvoiceLineCentimetres(
                liveInvoiceValue("Altol"),
                liveInvoiceValue("Alard"),
                liveInvoiceValue("Alertefa"),
                qtyVal,
                liveInvoiceValue("FatoraKmia"))
            dr.LengthCm = measure(0)
            dr.WidthCm = measure(1)
        End If

        dr.ThicknessCm = LineMetresToCentimetres(row, "Alertefa")
        If qtyVal > 0D Then dr.PieceCount = qtyVal

        ' The slab lookup runs only when all three dimensions are zero.
        If dr.LengthCm = 0D AndAlso dr.WidthCm = 0D AndAlso dr.ThicknessCm = 0D AndAlso dr.SourceBarcodeID > 0 Then
            Dim barcodeMeasure As Decimal() = Await Task.Run(Function() service.LoadSlabDimensions(dr.SourceBarcodeID))
            guard()
            ' After the await the row may be stale, so Nothing is returned and callers must allow
            ' for it.
            If version <> _shortcutDocumentVersion OrElse IsDisposed Then
                Return Nothing
            End If
            If barcodeMeasure IsNot Nothing Then
                dr.LengthCm = barcodeMeasure(0)
                dr.WidthCm = barcodeMeasure(1)
                dr.ThicknessCm = barcodeMeasure(2)
            End If
        End If

        ' AndAlso binds tighter than OrElse, so this is true for ExpenseItemType 1 or when both
        ' length and width are zero.
        dr.KeepsLineQuantity = row.Table.Columns.Contains("ExpenseItemType") AndAlso OBJ.ToDec(row("ExpenseItemType")) = 1D OrElse dr.LengthCm = 0D AndAlso dr.WidthCm = 0D
        Return dr
    End Function

    Private Async Function MoveInvoiceLineAsync(
        ByVal direction As Integer) As Task

        If _invoiceOrderReading OrElse Not InvoiceLineOrderCanEdit() Then
            Return
        End If

        ' With no order stamp, the grid is fully reloaded around the focused line first, and the
        ' move is skipped if presentation reports failure.
        If String.IsNullOrWhiteSpace(_invoiceOrderStamp) Then
            _invoiceOrderReading = True
            Try
                Dim focusedLineId As Long = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colIDNumber))
                FillGrid("", CInt(focusedLineId), False, FatoraGridRefreshMode.Full)
                If Not Await _gridPresentationTask Then
                    Return
                End If
            Finally
                ' Finally clears the flag even on the early return.
                _invoiceOrderReading = False
            End Try
        End If

        MoveInvoiceFocusedLine(direction)
    End Function

End Class
