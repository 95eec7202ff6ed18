' Cancels any attempt to close the agreement form while BtnAccept is disabled, and disposes the
' in-memory PDF stream once the form has closed.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Public Class FrmAgrement

    Private PdfStream As IO.MemoryStream

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If Not BtnAccept.Enabled Then
            e.Cancel = True
            XtraMessageBox.Show("يجب الضغط على أوافق للمتابعة", "تنبيه",
                              MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        MyBase.OnFormClosing(e) ' احتفظ بالدالة الأصلية للإغلاق
    End Sub


    Private Sub FrmSilaAgrement_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The field is set to Nothing after disposal so a later pass through here does not dispose
        ' it twice.
        If PdfStream IsNot Nothing Then
            PdfStream.Dispose()
            PdfStream = Nothing
        End If
    End Sub
End Class
