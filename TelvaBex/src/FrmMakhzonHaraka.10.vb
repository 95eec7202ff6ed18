' Builds the grouped stock-movement report and resolves a typed barcode into the report's item
' filter. The print handler first checks the amounts permission and reruns the search through
' SearchReportAsync. It then groups the grid's filtered rows, fills the report parameters and
' number formatting, and shows the result in the shared FrmReport viewer. The barcode handler uses
' _itemBarcodeLookupRunning to block overlapping runs. It captures the connection string and
' _itemSelectionRevision so that a result arriving after the selection changed is discarded.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports Bunifu
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports DevExpress.Utils
Imports Renci.SshNet
Imports System.Drawing.Printing
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports System.Windows.Forms
Imports System.Management
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports ZaldaTor.Core
Imports DevExpress.XtraTreeList.Data
Partial Public Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub BtnPrintGroupHaraka_Click(sender As Object, e As EventArgs) Handles BtnPrintGroupHaraka.Click
        Try

            ' The permission check comes before any query, so a user without amount rights
            ' triggers no search at all.
            If Not SilaInventoryReportQueryPolicy.CanViewAmounts() Then
                XtraMessageBox.Show("ليست لديك صلاحية عرض القيم المالية لهذا التقرير.", "صلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' A False result from the search ends here, so the report is only built after a search
            ' that succeeded.
            If Not Await SearchReportAsync() Then
                Return
            End If

            Dim numberFormatSnapshot = VelratoNumberFormat.Capture(OBJ.SQLconn.ConnectionString)
            ' Only rows left by the grid's current filter are copied and grouped, so filters the
            ' user applied on the grid carry into the printed report.
            Dim groupedData = SilaInventoryReportQueryPolicy.GroupMovementRows(SilaInventoryReportQueryPolicy.CopyFilteredRows(GridView1))
            Dim report As New RptMakhzonHarakaGroup() With {.DataSource = groupedData}
            report.Parameters("FromDate").Value = FromDate.EditValue
            report.Parameters("ToDate").Value = ToDate.EditValue
            report.Parameters("UserName").Value = UserCaption
            report.DisplayName = "تقرير حركة المخزون المجمعة"

            ' FrmReport is shared between reports, so these fields are reset to keep values from a
            ' previous report from showing up here.
            FrmReport.DocumentTitel = "تقرير حركة المخزون المجمعة"
            FrmReport.DocumentNo = ""
            FrmReport.HesabNum = ""
            FrmReport.reciver_number = ""
            VelratoNumberOutputOnly.Prepare(report, numberFormatSnapshot, Nothing, Nothing)
            report.CreateDocument()

            FrmReport.docViewer.DocumentSource = report
            FrmReport.docViewer.Refresh()
            FrmReport.ShowDialog()
            ' History is written only after the viewer dialog closes; an exception earlier skips
            ' the log entry.
            SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Me.Text & " المجمعة ]   عند الساعة: " & Now & " ")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطـأ في جلب حـركـة الصنــف.", ex, NameOf(FrmMakhzonHaraka) & "." & NameOf(BtnPrintGroupHaraka_Click), Me, "خطـأ في جلب حـركـة الصنــف" & vbNewLine & ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub
    Private Async Sub TxtItemBarcode_Click(sender As Object, e As EventArgs) Handles TxtItemBarcode.Click

        ' The running flag stops a second click from starting another lookup while one is still
        ' pending.
        If _itemBarcodeLookupRunning OrElse Not CanEditReportItemSelection() OrElse Not TxtItemBarcode.Enabled Then
            Return
        End If

        ' With no connection the captured value is an empty string, so the later request
        ' comparisons still have a value to match.
        Dim lookupConnection = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
        Dim lookupRevision = _itemSelectionRevision
        Dim pendingReportScope As IDisposable = Nothing
        _itemBarcodeLookupRunning = True

        Try
            Dim barcode As String = XtraInputBox.Show("الـرجـاء إدخـال رقـم الباركود...", "الـبـحـث عـن صنف", "")
            ' The input box is modal, so editability and request currency are checked again after
            ' it closes.
            If String.IsNullOrWhiteSpace(barcode) OrElse Not CanEditReportItemSelection() OrElse Not IsCurrentItemSelectionRequest(lookupConnection, lookupRevision) Then
                Return
            End If

            ' Filter inputs stay suspended only during the lookup and are re-enabled right after
            ' it; Finally covers the case where the await throws.
            pendingReportScope = SilaReportFilterPresentation.SuspendInputs(ReportFilterLayout, ReportDrawerLayout, PanelControl1)
            Dim resolvedItemId As Long = Await SilaInventoryReportQueryPolicy.ResolveBarcodeItemIdAsync(barcode)
            pendingReportScope.Dispose()
            pendingReportScope = Nothing

            ' The check repeats after the await because the connection or selection may have
            ' changed meanwhile.
            If Not CanEditReportItemSelection() OrElse Not IsCurrentItemSelectionRequest(lookupConnection, lookupRevision) Then
                Return
            End If

            ' Any id of zero or below is treated as an unknown barcode.
            If resolvedItemId > 0 Then
                ApplyReportItemSelection(resolvedItemId, barcode.Trim(), lookupConnection, lookupRevision)
            Else
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الباركود", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            ' Errors from an outdated request are swallowed silently.
            If IsCurrentItemSelectionRequest(lookupConnection, lookupRevision) Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر البحث عن الباركود.", ex, NameOf(FrmMakhzonHaraka) & "." & NameOf(TxtItemBarcode_Click), Me, "تعذر البحث عن الباركود." & vbNewLine & ex.Message, MessageBoxIcon.Error, "")
            End If
        Finally
            pendingReportScope?.Dispose()
            _itemBarcodeLookupRunning = False
        End Try
    End Sub
End Class
