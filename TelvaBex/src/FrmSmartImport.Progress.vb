Partial Public Class FrmSmartImport

    ''' <summary>Shows a save progress message; once a stop was asked for, the stopping notice stays.</summary>
    Private Sub ShowImportProgress(text As String)
        If IsDisposed OrElse (_saveCancellation IsNot Nothing AndAlso _saveCancellation.IsCancellationRequested) Then Return
        LblProgress.Text = text
    End Sub
End Class
