Partial Public Class FrmTarkeba

    ' Opens the item lookup for the next component, then moves to the new row's quantity.
    Private Sub FocusItemLookup()
        Try
            Dim newRow As DataRow = AddComponentFromLookup(Nothing)
            If newRow IsNot Nothing Then FocusComponentQuantityDeferred(newRow)
        Catch ex As Exception
            _lookupOpening = False
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmTarkeba.FocusItemLookup", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

End Class
