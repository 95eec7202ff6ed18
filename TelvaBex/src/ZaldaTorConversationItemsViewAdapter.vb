' Wraps a DevExpress ItemsView showing conversation items from a DataTable and tracks the scroll
' position through each row's "StableKey" column. CaptureAnchor and RestoreAnchor save and reapply
' the top and focused items across data reloads, IsAtLatest tells whether the view is at the
' bottom, and ScrollLatest jumps there. When scrolling to the end leaves the top item cut off, a
' temporary spacer row with a sized HTML template is appended so the view can scroll further; it
' is recognised by the "ItemKind" column and removed at the next ScrollLatest.
Imports System.Globalization
Imports DevExpress.Utils.Html
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Items
Imports DevExpress.XtraGrid.Views.Items.ViewInfo
Imports ZaldaTor.Core

Public NotInheritable Class ZaldaTorConversationItemsViewAdapter

    ''' <summary>
    ''' A gap of up to 4 pixels below the last item still counts as at latest.
    ''' </summary>
    Private Const LatestTolerancePixels As Long = 4
    ''' <summary>
    ''' ItemKind value that marks spacer rows: such rows get _scrollSpacerTemplate and are deleted
    ''' by RemoveScrollSpacer.
    ''' </summary>
    Private Const ScrollSpacerKind As String = "__ScrollSpacer"
    Private ReadOnly _view As ItemsView
    ''' <summary>
    ''' Rebuilt by each AddScrollSpacer with the needed height; it stays set after removal but
    ''' applies only to rows of the spacer kind.
    ''' </summary>
    Private _scrollSpacerTemplate As HtmlTemplate

    Public Sub New(view As ItemsView)
        If view Is Nothing Then
            Throw New ArgumentNullException(NameOf(view))
        End If
        _view = view
        ' The handler gives spacer rows their template whenever the view asks for one.
        AddHandler _view.QueryItemTemplate, AddressOf View_QueryItemTemplate
    End Sub

    Public Function IsAtLatest() As Boolean
        ' An empty view counts as at latest.
        If _view.DataRowCount <= 0 Then Return True

        EnsureInitialized()
        Dim view_info = TryCast(_view.GetViewInfo(), ItemsViewInfo)
        ' Without measure info, it falls back to the view's last-visible-row check, which has no
        ' pixel tolerance.
        If view_info?.ItemsMeasureInfo Is Nothing Then Return _view.IsLastVisibleRow
        Return view_info.ItemsMeasureInfo.PixelToEnd <= LatestTolerancePixels
    End Function

    Public Function CaptureAnchor() As SupportConversationScrollAnchor
        EnsureInitialized()
        Dim top_handle = _view.FocusedRowHandle
        Dim view_info = TryCast(_view.GetViewInfo(), ItemsViewInfo)
        If view_info IsNot Nothing AndAlso view_info.ItemsMeasureInfo IsNot Nothing AndAlso view_info.ItemsMeasureInfo.HasItems Then
            ' The measured top item is preferred; the focused row is used only when nothing has
            ' been measured.
            top_handle = view_info.ItemsMeasureInfo.TopRowHandle
        End If
        ' OffsetPixels is the pixel scroll position, clamped at zero, which RestoreAnchor uses
        ' only if ItemKey is gone after a reload.
        Return New SupportConversationScrollAnchor With {
            .ItemKey = StableKeyAt(top_handle),
            .FocusedItemKey = StableKeyAt(_view.FocusedRowHandle),
            .OffsetPixels = Math.Max(0, _view.TopRowPixel)
        }
    End Function

    ''' <summary>
    ''' The anchored item is scrolled into view. The saved pixel offset is applied only when that
    ''' item no longer exists, and focus is set last. Keys that no longer exist are skipped.
    ''' </summary>
    Public Sub RestoreAnchor(anchor As SupportConversationScrollAnchor)
        If anchor Is Nothing OrElse _view.DataRowCount <= 0 Then Return
        EnsureInitialized()

        Dim handle = FindHandle(anchor.ItemKey)
        If handle >= 0 Then
            _view.MakeRowVisible(handle)
        Else
            _view.TopRowPixel = Math.Max(0, anchor.OffsetPixels)
        End If
        handle = FindHandle(anchor.FocusedItemKey)
        If handle >= 0 Then _view.FocusedRowHandle = handle
    End Sub

    Public Sub ScrollLatest()
        If _view.DataRowCount <= 0 Then Return
        ' The old spacer goes first, so the end position and the cut-off check are based on real
        ' items.
        RemoveScrollSpacer()
        EnsureInitialized()
        _view.ScrollToEnd()
        _view.MoveLastVisible()
        EnsureWholeTopRowAtLatest()
    End Sub

    Private Sub EnsureWholeTopRowAtLatest()
        EnsureInitialized()
        Dim view_info = TryCast(_view.GetViewInfo(), ItemsViewInfo)
        If view_info?.ItemsMeasureInfo Is Nothing OrElse Not view_info.ItemsMeasureInfo.HasItems Then Return

        ' Example: with TopRowPixel 100 and item tops at 40, 160 and 300, the nearest top below
        ' 100 is 160, so lower_shift is 60, the part of the top row left cut off. With no item
        ' below, DefaultIfEmpty gives 100 and the shift is 0.
        Dim top_row_pixel = view_info.ItemsMeasureInfo.TopRowPixel
        Dim full_row_bottom_pixel = view_info.ItemsMeasureInfo.Items _
            .Where(Function(item) item.Bounds.Top > top_row_pixel) _
            .Select(Function(item) item.Bounds.Top) _
            .DefaultIfEmpty(top_row_pixel) _
            .Min()
        Dim lower_shift = full_row_bottom_pixel - top_row_pixel
        ' Nothing changes when the shift is zero, larger than the client area, or no spacer could
        ' be added; otherwise the layout is refreshed and the view scrolled to the end again to
        ' use the extra height.
        If lower_shift <= 0 OrElse lower_shift > view_info.ClientBounds.Height OrElse
           Not AddScrollSpacer(lower_shift) Then Return

        EnsureInitialized()
        _view.LayoutChanged()
        _view.ScrollToEnd()
        _view.MoveLastVisible()
    End Sub

    Private Function AddScrollSpacer(height As Integer) As Boolean
        ' A spacer can be added only when the grid is bound directly to a DataTable with an
        ' ItemKind column; False tells the caller to skip the second scroll.
        Dim table = TryCast(If(_view.GridControl Is Nothing, Nothing, _view.GridControl.DataSource), DataTable)
        If table Is Nothing OrElse Not table.Columns.Contains("ItemKind") Then Return False

        ' The height is written with the invariant culture, so the CSS number never gets a
        ' locale-specific format.
        _scrollSpacerTemplate = New HtmlTemplate("<div class='scroll-spacer'></div>",
                                                 ".scroll-spacer{height:" & height.ToString(CultureInfo.InvariantCulture) &
                                                 "px;min-height:" & height.ToString(CultureInfo.InvariantCulture) & "px;width:1px}")
        Dim row = table.NewRow()
        row("ItemKind") = ScrollSpacerKind
        ' An empty StableKey keeps the spacer out of anchors: StableKeyAt returns it as empty and
        ' FindHandle never matches a blank key.
        If table.Columns.Contains("StableKey") Then row("StableKey") = String.Empty
        table.Rows.Add(row)
        _view.RefreshData()
        Return True
    End Function

    Private Sub RemoveScrollSpacer()
        Dim table = TryCast(If(_view.GridControl Is Nothing, Nothing, _view.GridControl.DataSource), DataTable)
        If table Is Nothing OrElse Not table.Columns.Contains("ItemKind") Then Return
        ' Runs backward so RemoveAt does not shift rows that are still to be checked.
        For index = table.Rows.Count - 1 To 0 Step -1
            If String.Equals(Convert.ToString(table.Rows(index)("ItemKind")), ScrollSpacerKind, StringComparison.Ordinal) Then
                table.Rows.RemoveAt(index)
            End If
        Next
    End Sub

    Private Sub View_QueryItemTemplate(sender As Object, e As QueryItemTemplateEventArgs)
        Dim row_view = TryCast(e.Row, DataRowView)
        Dim row = If(row_view Is Nothing, TryCast(e.Row, DataRow), row_view.Row)
        ' Only spacer rows get a template here, and only once one has been built; other rows keep
        ' the template the view would otherwise use.
        If row IsNot Nothing AndAlso _scrollSpacerTemplate IsNot Nothing AndAlso
           row.Table.Columns.Contains("ItemKind") AndAlso
           String.Equals(Convert.ToString(row("ItemKind")), ScrollSpacerKind, StringComparison.Ordinal) Then
            e.Template = _scrollSpacerTemplate
        End If
    End Sub

    Private Sub EnsureInitialized()
        ' Forces the grid to initialize so that view info and row handles are available before
        ' measuring or scrolling.
        If _view.GridControl IsNot Nothing Then _view.GridControl.ForceInitialize()
    End Sub

    Private Function FindHandle(stableKey As String) As Integer
        If String.IsNullOrWhiteSpace(stableKey) Then Return -1
        ' Linear search; if keys repeat, the lowest handle wins.
        For handle = 0 To _view.DataRowCount - 1
            If String.Equals(StableKeyAt(handle), stableKey, StringComparison.Ordinal) Then Return handle
        Next
        Return -1
    End Function

    Private Function StableKeyAt(rowHandle As Integer) As String
        ' Negative handles, rows without a StableKey column and DBNull keys all give the empty
        ' key.
        If rowHandle < 0 Then Return String.Empty
        Dim row = _view.GetDataRow(rowHandle)
        If row Is Nothing OrElse Not row.Table.Columns.Contains("StableKey") OrElse row.IsNull("StableKey") Then Return String.Empty
        Return Convert.ToString(row("StableKey"))
    End Function

End Class
