Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmQaidMaly
    ''' <summary>
    ''' Focuses the started draft's cell after the current event: followed by its DataRow where it has one,
    ''' else (the new-item row) by its handle.
    ''' </summary>
    Private Sub QaidGridFocusDraftDeferred(row As DataRow, rowHandle As Integer, column As GridColumn)
        If row IsNot Nothing Then QaidGridFocusCellDeferred(row, column) Else QaidGridFocusCellDeferred(rowHandle, column)
    End Sub
End Class
