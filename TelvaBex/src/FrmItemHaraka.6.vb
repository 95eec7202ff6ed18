' Handles a click on the barcode box by prompting for a barcode, resolving it to an item id
' without blocking the form, and applying that item only if the request is still current. The
' connection string and selection revision are captured first and rechecked after the prompt and
' after the await, so stale results are dropped.
Imports System.Runtime.CompilerServices


Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Partial Public Class FrmItemHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub TxtItemBarcode_Click(sender As Object, e As EventArgs) Handles TxtItemBarcode.Click
        ' The running flag stops a second prompt while one lookup is pending; Finally always
        ' clears it.
        If _itemBarcodeLookupRunning OrElse Not CanEditReportItemSelection() OrElse Not TxtItemBarcode.Enabled Then Exit Sub
        Dim connectionString As String = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
        Dim requestRevision As Integer = _itemSelectionRevision
        Dim filterGuard As IDisposable = Nothing
        _itemBarcodeLookupRunning = True
        Try
            Dim barcode As String = XtraInputBox.Show("الـرجـاء إدخـال رقـم الباركود...", "الـبـحـث عـن صنف", "")
            If String.IsNullOrWhiteSpace(barcode) OrElse Not CanEditReportItemSelection() OrElse Not IsCurrentItemSelectionRequest(connectionString, requestRevision) Then Exit Sub
            ' Filter inputs stay suspended only during the await; the guard is released right
            ' after it.
            filterGuard = SilaReportFilterPresentation.SuspendInputs(ReportFilterLayout, ReportDrawerLayout, PanelControl1)

            Dim itemId As Long = Await SilaInventoryReportQueryPolicy.ResolveBarcodeItemIdAsync(barcode)

            filterGuard.Dispose()
            filterGuard = Nothing

            ' Selection state may have changed during the await, so editability and currency are
            ' checked again.
            If Not CanEditReportItemSelection() OrElse Not IsCurrentItemSelectionRequest(connectionString, requestRevision) Then Exit Sub
            ' Zero or a negative id counts as not found.
            If itemId > 0 Then
                ApplyReportItemSelection(itemId, barcode.Trim(), connectionString, requestRevision)
            Else
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الباركود", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            ' Failures of superseded requests are silently discarded.
            If IsCurrentItemSelectionRequest(connectionString, requestRevision) Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity(
                    "تعذر البحث عن الباركود.",
                    ex,
                    "FrmItemHaraka.TxtItemBarcode_Click",
                    Me,
                    "تعذر البحث عن الباركود." & vbCrLf & ex.Message,
                    MessageBoxIcon.Error,
                    ""
                )
            End If
        Finally
            ' Releases the guard only when an exception skipped the normal dispose.
            filterGuard?.Dispose()
            _itemBarcodeLookupRunning = False
        End Try
    End Sub

End Class
