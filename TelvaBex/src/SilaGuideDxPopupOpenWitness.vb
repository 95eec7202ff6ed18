' Watches one grid's context menu and runs a callback the first time a user right-clicks a data
' row and that menu actually appears on screen. Create checks the form, the menu path and the
' grid, then the instance hooks the grid view's PopupMenuShowing event and the menu's Popup event.
' Each handler bumps a counter and queues a deferred check on the form's message loop. The check
' runs the callback once, only when each event was seen exactly once, the grid keeps its original
' data source and a live popup surface exists. Dispose unhooks both handlers.
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

Friend NotInheritable Class SilaGuideDxPopupOpenWitness
    Implements IDisposable

    Private ReadOnly _root As Control
    Private ReadOnly _grid As GridControl
    Private ReadOnly _view As GridView
    Private ReadOnly _menu As PopupMenu
    Private ReadOnly _source As Object
    Private ReadOnly _done As Action
    Private _rows As Integer
    Private _popups As Integer
    Private _disposed As Boolean
    Private _completed As Boolean

    Private Sub New(root As Control, grid As GridControl, view As GridView, menu As PopupMenu, done As Action)
        _root = root
        _grid = grid
        _view = view
        _menu = menu
        _done = done
        ' Captured so the check can refuse to complete if the grid is rebound after the witness
        ' starts.
        _source = grid.DataSource
        AddHandler _view.PopupMenuShowing, AddressOf RowMenuShowing
        AddHandler DirectCast(_menu, PopupMenuBase).Popup, AddressOf MenuShown
    End Sub

    Friend Shared Function Create(root As Control, control As Control, menuPath() As String, done As Action) As SilaGuideDxPopupOpenWitness
        ' Any other form type name, menu path or grid name yields Nothing, so callers must handle
        ' a missing witness.
        If root Is Nothing OrElse root.GetType().Name <> "FrmMakhzonMelsavel" OrElse menuPath Is Nothing OrElse menuPath.Length <> 1 OrElse menuPath(0) <> "PopupMenu1" OrElse control Is Nothing OrElse control.Name <> "GridControl1" Then Return Nothing
        Dim status = String.Empty
        Dim menu = SilaGuideDxPopupTarget.ResolveMenu(root, menuPath(0), status)
        Dim grid = TryCast(control, GridControl)
        Dim view = If(grid Is Nothing, Nothing, TryCast(grid.MainView, GridView))
        If menu Is Nothing OrElse grid Is Nothing OrElse view Is Nothing OrElse grid.IsDisposed OrElse Not grid.Visible Then Return Nothing
        Return New SilaGuideDxPopupOpenWitness(root, grid, view, menu, done)
    End Function

    Private Sub RowMenuShowing(sender As Object, e As PopupMenuShowingEventArgs)
        ' Only right-clicks on real data rows count; negative row handles such as group or
        ' new-item rows are ignored.
        If _disposed OrElse _completed OrElse e.HitInfo Is Nothing OrElse Not e.HitInfo.InRow OrElse e.HitInfo.RowHandle < 0 Then Return
        _rows += 1
        QueueCheck()
    End Sub

    Private Sub MenuShown(sender As Object, e As EventArgs)
        If _disposed OrElse _completed Then Return
        _popups += 1
        QueueCheck()
    End Sub

    Private Sub QueueCheck()
        If _root.IsDisposed OrElse Not _root.IsHandleCreated Then Return
        ' Posted rather than run inline so the check sees the state after the native menu event
        ' finishes; it is skipped when the form has no handle.
        _root.BeginInvoke(New Action(AddressOf CheckAfterNativeEvent))
    End Sub

    Private Sub CheckAfterNativeEvent()
        ' A second row right-click or a second popup pushes a count past 1, so this instance then
        ' never completes.
        If _disposed OrElse _completed OrElse _root.IsDisposed OrElse _rows <> 1 OrElse _popups <> 1 OrElse Not ReferenceEquals(_grid.DataSource, _source) OrElse SilaGuideDxPopupTarget.ActualSurface(_root, _menu) Is Nothing Then Return
        _completed = True
        _done()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _disposed Then Return
        _disposed = True
        RemoveHandler _view.PopupMenuShowing, AddressOf RowMenuShowing
        RemoveHandler DirectCast(_menu, PopupMenuBase).Popup, AddressOf MenuShown
    End Sub
End Class
