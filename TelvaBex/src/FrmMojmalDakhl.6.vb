' Asks the user for a barcode, looks up its item id asynchronously, and applies that item as the
' report's item selection. The connection string and selection revision are captured before any
' wait and checked again afterwards, so a result is dropped once the form's selection state has
' moved on. A running flag stops a second lookup from starting before the first ends.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Partial Public Class FrmMojmalDakhl
    Inherits XtraForm

    Private Async Sub TxtItemBarcode_Click(sender As Object, e As EventArgs) Handles TxtItemBarcode.Click
        If _itemBarcodeLookupRunning OrElse Not CanEditReportItemSelection() OrElse Not TxtItemBarcode.Enabled Then
            Exit Sub
        End If

        Dim barcodeLookupConnectionString = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
        ' Passed with the captured connection string to IsCurrentItemSelectionRequest after each
        ' wait, to tell whether this lookup is still current.
        Dim barcodeLookupSelection = _itemSelectionRevision
        Dim barcodeLookupInputSuspension As IDisposable = Nothing
        _itemBarcodeLookupRunning = True
        Try
            Dim barcodeText = XtraInputBox.Show("الـرجـاء إدخـال رقـم الباركود...", "الـبـحـث عـن صنف", "")
            If String.IsNullOrWhiteSpace(barcodeText) OrElse
               Not CanEditReportItemSelection() OrElse
               Not IsCurrentItemSelectionRequest(barcodeLookupConnectionString, barcodeLookupSelection) Then
                Exit Sub
            End If

            ' Inputs are suspended only for the database wait, not while the input box is open.
            barcodeLookupInputSuspension = SilaReportFilterPresentation.SuspendInputs(New Control() {
                ReportFilterLayout,
                ReportDrawerLayout,
                PanelControl1})
            Dim itemId = Await SilaInventoryReportQueryPolicy.ResolveBarcodeItemIdAsync(barcodeText)
            ' Released before any selection or message is shown; setting Nothing keeps Finally
            ' from disposing it twice.
            barcodeLookupInputSuspension.Dispose()
            barcodeLookupInputSuspension = Nothing
            If Not CanEditReportItemSelection() OrElse Not IsCurrentItemSelectionRequest(barcodeLookupConnectionString, barcodeLookupSelection) Then
                Exit Sub
            End If
            ' A zero or negative id is treated as no matching item.
            If itemId > 0 Then
                ApplyReportItemSelection(itemId, barcodeText.Trim(), barcodeLookupConnectionString, barcodeLookupSelection)
            Else
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الباركود", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            ' Failures of a lookup that is no longer current are dropped without a message.
            If IsCurrentItemSelectionRequest(barcodeLookupConnectionString, barcodeLookupSelection) Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر البحث عن الباركود.", ex, "FrmMojmalDakhl.TxtItemBarcode_Click",
                                                            Me, "تعذر البحث عن الباركود." & vbNewLine & ex.Message, MessageBoxIcon.Hand, "")
            End If
        Finally
            If barcodeLookupInputSuspension IsNot Nothing Then barcodeLookupInputSuspension.Dispose()
            ' Cleared in Finally so that early exits and failures also allow the next lookup.
            _itemBarcodeLookupRunning = False
        End Try
    End Sub
End Class
