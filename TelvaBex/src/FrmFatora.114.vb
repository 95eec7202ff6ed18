' Handles a mouse press on the grouped-print button by awaiting the grouped print of the saved
' invoice and showing any failure as a warning box.
Imports System.Text.Json
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports RestoreInvoice
Imports ZaldaTor
Imports System.Windows.Forms
Imports DevExpress.Utils

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub BtnPrintAsGroup_MouseDown(sender As Object, e As MouseEventArgs, Optional IsPrintTaslem As Boolean = False) Handles BtnPrintAsGroup.MouseDown

        Try
            Await PrintSavedInvoiceGroupedAsync(sender, e, IsPrintTaslem)
        Catch ex As Exception
            ' GetBaseException shows the innermost exception's message, so the cause is reported
            ' rather than a wrapper.
            XtraMessageBox.Show(ex.GetBaseException.Message, "تعذر إعداد النسخة المحفوظة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

End Class
