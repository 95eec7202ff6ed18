Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmFatora
    Inherits XtraForm
#Disable Warning IDE0051 ' معالج الأحداث
#Disable Warning BC42105 ' لا يمكن أن تُرجع الدالة قيمة على جميع مسارات التحكم
#Disable Warning BC42353 ' لا يُعد أي من أنواع الإرجاع للدالة غير متزامنة قابلة للانتظار. هل تقصد التصريح عن نوع إرجاع آخر؟
#Disable Warning BC42104 ' لا يمكن أن تُرجع الدالة "غير متزامنة" قيمة قبل موضع العبارة "انتظر"، وسيتم فقدان قيمة الإرجاع
#Disable Warning CA1416 ' للتحقق من التوافق عبر الأنظمة الأساسية
    Private Async Sub UnitName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles UnitName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ' The delete button reuses the Delete-key handling so the unit is cleared through one
            ' path; the click is marked beforehand.
            UnitName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            ' Returning here keeps unit selection from opening right after the unit was cleared.
            Exit Sub
        End If
        Await SelectItemUnitAsync(True)
    End Sub
End Class
