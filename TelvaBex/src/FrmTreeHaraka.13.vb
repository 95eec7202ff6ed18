' Routes three UI events to async row expansion, collapse and search; a busy flag, checked
' alongside the search flag, stops the details toggle from re-entering.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.Utils

Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub ChShowFatoraDetails_Toggled(sender As Object, e As EventArgs) Handles ChShowFatoraDetails.Toggled
        ' Re-entrancy guard
        If _detailsToggleBusy OrElse _searchBusy Then Return
        ' Set before the first Await, so a toggle fired while expansion is still running returns
        ' at the guard.
        _detailsToggleBusy = True
        Try
            If ChShowFatoraDetails.IsOn Then
                Await ExpandAllFatoraRowsAsync()
            Else
                CollapseAllFatoraRows()
            End If
        Finally
            ' Cleared in Finally so an exception during expansion does not leave the toggle
            ' blocked.
            _detailsToggleBusy = False
        End Try
    End Sub
    Private Async Sub BarOpenAllRows_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarOpenAllRows.ItemClick
        Await ExpandAllFatoraRowsAsync()
    End Sub
    Private Async Sub BtnSearch_Click(sender As Object, e As EventArgs) Handles BtnSearch.Click
        Await PerformSearchAsync()

    End Sub

End Class
