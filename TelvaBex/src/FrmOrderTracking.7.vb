' Loads and caches, per order key, a grid row's linked targets and work order ID on a background
' connection, and switches the side selector before reloading orders. A cached result is dropped
' if the form was disposed or _version changed during the load.
Imports System.Data.SqlClient

Partial Public Class FrmOrderTracking
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Order grouping"

    Private Async Sub PrefetchRowInfo(ByVal rowHandle As Integer)
        If rowHandle < 0 Then Return
        Dim row = OrdersView.GetDataRow(rowHandle)
        If row Is Nothing Then Return

        Dim order = OrderKey(row)
        If _linkedByOrder.ContainsKey(order) Then Return

        ' Snapshot of _version, compared after the await to discard results from an older load.
        Dim requested = _version
        Dim connection = VelratoReadOnlyDataLoader.CaptureCompanySource()
        ' Row values are copied before Task.Run so the background lambda never reads the grid row.
        Dim sheetID As Long = CLng(row("SheetID"))
        Dim fatoraID As Long = CLng(row("FatoraID"))

        Try
            Dim data = Await Task.Run(
                Function()
                    Using con = New SqlConnection(connection)
                        con.Open()
                        Dim linked = VelratoOrderWorkflowScreenService.LinkedTargets(con, sheetID, fatoraID)
                        Dim workOrderID = ReadWorkOrderId(con, sheetID, fatoraID)
                        Return Tuple.Create(linked, workOrderID)
                    End Using
                End Function)

            ' ContainsKey is checked again because another prefetch for the same order may have
            ' finished during the await.
            If IsDisposed OrElse requested <> _version OrElse _linkedByOrder.ContainsKey(order) Then Return
            _linkedByOrder(order) = data.Item1
            _workOrderByOrder(order) = data.Item2
        Catch
        End Try
    End Sub

    Friend Async Sub ShowSide(ByVal purchase As Boolean)
        ' Purchase maps to index 1, otherwise 2, and an unchanged selection skips the reload.
        Dim index = If(purchase, 1, 2)
        If SideEditor.SelectedIndex = index Then Return
        SideEditor.SelectedIndex = index
        Await ShowOrdersAsync()
    End Sub

#End Region

End Class
