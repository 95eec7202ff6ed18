Partial Public Class FrmMakhzonHaraka

    ''' <summary>Called on a new instance with the window of this report already open: that window searches again so it shows current records.</summary>
    Public Sub RefreshCurrentRecordOpen(openForm As Form)
        Dim target = TryCast(openForm, FrmMakhzonHaraka)
        If target Is Nothing OrElse target.IsDisposed Then Return
        target.BtnSearch.PerformClick()
    End Sub
End Class
