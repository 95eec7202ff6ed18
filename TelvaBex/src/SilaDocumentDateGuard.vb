' A document date far ahead of today is most often a typing slip (a wrong year or month). The user
' is warned and may keep it: nothing is blocked.
Public NotInheritable Class SilaDocumentDateGuard

    ' Days ahead of today beyond which a document date counts as far in the future.
    Public Const FarFutureDays As Integer = 30

    Private Sub New()
    End Sub

    Public Shared Sub WarnIfFarFuture(ByVal owner As IWin32Window, ByVal documentDate As DevExpress.XtraEditors.DateEdit)
        If documentDate Is Nothing OrElse documentDate.EditValue Is Nothing OrElse IsDBNull(documentDate.EditValue) Then Return
        Dim value As Date
        If Not Date.TryParse(Convert.ToString(documentDate.EditValue), value) Then Return
        If value.Date <= Date.Today.AddDays(FarFutureDays) Then Return
        DevExpress.XtraEditors.XtraMessageBox.Show(owner,
            "تاريخ المستند " & value.ToString("yyyy-MM-dd") & " بعيد في المستقبل. تأكد من صحته قبل الحفظ.",
            "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

End Class
