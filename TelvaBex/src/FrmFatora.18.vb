' Keeps keyboard focus moving through the item-entry editors that sit over the grid's new-item
' row, and keeps that row placed and visible. Each stop editor has a rank in _entryStopRanks; the
' enter and leave handlers record the current and previous rank, and comparing the two gives the
' direction of travel when a stop whose column is hidden must be skipped. Most work is deferred
' through BeginInvoke or a short timer so it runs after the grid has finished its own event
' handling and layout, and a queued flag per kind of request merges repeated requests into one
' pending call. EntryCellRects works out the visible rectangles of the new-item row's cells, and
' EnsureHeaderFit widens column bounds to fit their captions, repeating only when a signature of
' the font and the columns changes.
Imports System.Text

Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    'تعريف المتغيرات 

    ' ════════════════════════════════════════════════════════════════════════
    ' تحد تنقل الادخال
    ' ════════════════════════════════════════════════════════════════════════

    ' -- تثبيت مكان صف الادخال
    ' -- هل الصنف في الباركود
    ' -- منطقة الصف 
    ' -- مؤشر الحالة الحالية 

    ' -- ترتيب محددات الوصول القياسية 

    ' ════════════════════════════════════════════════════════════════════════
    ' تحد المؤشر التالي
    ' ════════════════════════════════════════════════════════════════════════

    Private Sub EntryRunRedirect(source As Control, resolveTarget As Func(Of Control), Optional attempt As Integer = 0)
        ' Moves focus from source to the control that resolveTarget returns. The resolver is
        ' called only at this point, so the target reflects the state when the redirect runs, not
        ' when it was queued. Nothing happens if the user has already moved focus out of source.
        Try
            If IsDisposed OrElse Disposing Then
                Return
            End If

            ' While an item entry is still pending, retry shortly.
            If HasPendingItemEntry() Then
                ' Each retry waits 50 ms, and there are at most 100 retries, so a redirect waits
                ' about 5 seconds at most and is then dropped without notice. Each timer stops and
                ' disposes itself before recursing, so a chain has only one live timer at a time.
                If attempt < 100 Then
                    Dim settle As New Timer With {.Interval = 50}
                    AddHandler settle.Tick,
                        Sub()
                            settle.Stop()
                            settle.Dispose()
                            EntryRunRedirect(source, resolveTarget, attempt + 1)
                        End Sub
                    settle.Start()
                End If
                Return
            End If

            If Not source.ContainsFocus Then
                Return
            End If

            ' In bar mode, while ItemID converts to zero, the focus stays where it is.
            If _entryItemInBar AndAlso
                    OBJ.ToDec(ItemID.Text) = 0 Then
                Return
            End If

            Dim target As Control = resolveTarget()
            ' A target equal to source would only select the same editor again. CanFocus filters
            ' out disabled or hidden targets.
            If target Is Nothing OrElse ReferenceEquals(target, source) OrElse Not target.CanFocus Then
                Return
            End If

            target.Select()
            ' Selecting the whole text lets the next keystrokes replace the old value.
            If TypeOf target Is DevExpress.XtraEditors.TextEdit Then
                CType(target, DevExpress.XtraEditors.TextEdit).SelectAll()
            End If
        Catch ex As Exception
            ' Failures are recorded rather than rethrown, because this runs from event handlers
            ' and timer ticks.
            TelvaBex.VelratoFailureDiagnostics.Capture(ex, "FrmFatora.EntryRunRedirect", "", Nothing)
        End Try
    End Sub

    ' ════════════════════════════════════════════════════════════════════════
    ' عودة المؤشر بعد الحفظ
    ' ════════════════════════════════════════════════════════════════════════
    Private Function EntryFreshRedirect(arrived As Control) As Boolean
        ' Handles the one-shot _entryItemFresh flag after a save. Arriving at ItemBarcode leaves
        ' the flag set for a later arrival.
        If Not _entryItemFresh OrElse ReferenceEquals(arrived, ItemBarcode) Then
            Return False
        End If
        ' The flag is cleared before the remaining checks, so an arrival that is not redirected
        ' still uses it up.
        _entryItemFresh = False

        If Not EntryNavActive() OrElse Not arrived.Enabled OrElse
           Not (ReferenceEquals(arrived, Altol) OrElse ReferenceEquals(arrived, FatoraKmia)) Then
            Return False
        End If

        ' firstStop is worked out here only for the return value; the queued resolver looks up the
        ' stop again when it runs.
        Dim firstStop As Control = EntryExpectedStop(ItemBarcode, True)
        QueueEntryRedirect(arrived, Function() EntryExpectedStop(ItemBarcode, True))

        ' True tells EntryRow_StopEnter to stop processing, because the focus is about to move to
        ' a different stop.
        Return firstStop IsNot Nothing AndAlso Not ReferenceEquals(firstStop, arrived)
    End Function

    ' ════════════════════════════════════════════════════════════════════════
    ' تحد تغيير الصف
    ' تثبيت الوضعية
    ' ════════════════════════════════════════════════════════════════════════
    Private Sub EntryRow_StopEnter(sender As Object, e As EventArgs)
        ' Runs on Enter of each ranked stop editor. Editors without a rank, and calls made before
        ' the row is ready, are ignored.
        Dim editor As Control = TryCast(sender, Control)
        Dim rank As Integer

        If editor Is Nothing OrElse Not _entryRowReady OrElse _entryStopRanks Is Nothing OrElse IsDisposed OrElse
           Disposing OrElse Not _entryStopRanks.TryGetValue(editor, rank) Then
            Return
        End If

        ' Keeping the old rank lets later hops tell the direction: previous 5 and current 3 means
        ' the user is moving backward.
        _entryPreviousRank = _entryCurrentRank
        _entryCurrentRank = rank

        If EntryFreshRedirect(editor) Then Return

        If Not EntryRowWanted() OrElse Not EntryEditorOverlayable(editor) Then Return

        ' A stop editor of a column that is out of view: hop over hidden
        ' columns, or pull a visible one back into view.
        Dim column As GridColumn = EntryColumnOf(editor)
        If column Is Nothing Then Return
        If Not column.Visible Then
            ' Pass over anything hidden and land on the nearest visible stop.
            QueueEntryHop(editor)
            Return
        End If
        ' A visible column that has no cell rect in _entryLastCells is scrolled into view, and the
        ' row is placed again after layout.
        If Not _entryLastCells.ContainsKey(column) Then
            Try
                GridView1.MakeColumnVisible(column)
            Catch
            End Try
            QueueEntryRowPlacement()
        End If
    End Sub

    ' Losing the last stop to another control means the user has left the
    ' entry; the stale rank timeline must not be inherited by whatever stop
    ' they eventually reach by keyboard.
    Private Sub EntryRow_StopLeave(sender As Object, e As EventArgs)
        ' Handles Leave of each stop.
        If Not IsHandleCreated OrElse IsDisposed OrElse Disposing Then
            Return
        End If

        Try
            ' Deferred because, during Leave, the next control does not have focus yet. Checking
            ' afterwards lets a move from one stop to another keep the rank history.
            BeginInvoke(CType(
                Sub()
                    If IsDisposed OrElse Disposing OrElse _entryStopRanks Is Nothing Then Return
                    For Each stop_ In _entryStopRanks.Keys
                        If stop_.ContainsFocus Then Return
                    Next
                    ' A rank of -1 means there is no history. _entryPreviousRank > rank is then
                    ' false, so the next hop searches forward first.
                    _entryCurrentRank = -1
                    _entryPreviousRank = -1
                End Sub, MethodInvoker))
        Catch
        End Try
    End Sub

    ' A stop that holds the focus while its column is hidden or drawn outside
    ' the rows area: move the focus to a neighbouring stop, or bring the
    ' column into view.
    Private Sub EntryRescueParkedFocus()
        ' _entryRescuing prevents re-entry while Select raises focus events during the loop. The
        ' rescue is also skipped while _entrySaveHiding is set.
        If _entryRescuing OrElse _entrySaveHiding OrElse Not _entryRowReady OrElse _entryStopRanks Is Nothing OrElse
           IsDisposed OrElse Disposing OrElse Not Visible OrElse Not EntryRowWanted() Then
            Return
        End If

        _entryRescuing = True
        Try
            For Each pair In _entryStopRanks
                Dim editor As Control = pair.Key
                ' ItemBarcode and BtnSaveItem are never rescued. Only the stop that actually
                ' contains the focus is handled.
                If ReferenceEquals(editor, ItemBarcode) OrElse ReferenceEquals(editor, BtnSaveItem) OrElse
                   Not editor.ContainsFocus Then
                    Continue For
                End If

                Dim column As GridColumn = EntryColumnOf(editor)
                ' The loop ends at the first focused stop that has no column or needs no action.
                If column Is Nothing Then Exit For

                If Not column.Visible Then
                    ' Route the focus to the neighbouring stop in the user's
                    ' direction of travel. EntryNextAvailableStop already skips
                    ' invisible stops.
                    Dim backward As Boolean = _entryPreviousRank > pair.Value
                    ' Searches in the direction of travel first, then the other way. Example:
                    ' previous rank 4 and this stop at rank 2 make backward True, so ranks 1 and 0
                    ' are tried before 3 upward.
                    Dim target As Control = If(EntryNextAvailableStop(pair.Value, Not backward), EntryNextAvailableStop(pair.Value, backward))
                    ' With no stop available in either direction, the focus falls back to
                    ' ItemBarcode.
                    If target Is Nothing Then target = ItemBarcode
                    If target.CanFocus Then target.Select()
                    Return
                End If

                ' The column already has a cell rect, so the stop is shown in place and nothing
                ' needs to move.
                If _entryLastCells.ContainsKey(column) Then Exit For

                ' The focused column would be drawn outside the rows area —
                ' bring it into full view, unless the grid refuses to scroll
                ' that far at all.
                Dim leftBefore As Integer = GridView1.LeftCoord
                Try
                    GridView1.MakeColumnVisible(column)
                Catch
                End Try
                ' An unchanged LeftCoord means the grid did not scroll. Placing the row again
                ' would change nothing, so the rescue stops.
                If GridView1.LeftCoord = leftBefore Then Exit For

                QueueEntryRowPlacement()
                Return
            Next
        Finally
            _entryRescuing = False
        End Try
    End Sub

    Private Sub EntryRow_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Activating the form runs the focus rescue.
        EntryRescueParkedFocus()
    End Sub

    ' ════════════════════════════════════════════════════════════════════════
    ' تمرير الأفقي الاتوماتيكي
    ' ════════════════════════════════════════════════════════════════════════
    Private Sub QueueEntryHop(editor As Control)
        ' Only one hop can be pending at a time. Direction and rank are captured now, because
        ' later Enter events overwrite the rank fields before the callback runs.
        If _entryHopQueued OrElse Not IsHandleCreated Then Return
        _entryHopQueued = True
        Dim backward As Boolean = _entryPreviousRank > _entryCurrentRank
        Dim rank As Integer = _entryCurrentRank
        Try
            BeginInvoke(CType(
                Sub()
                    _entryHopQueued = False
                    ' The hop is abandoned if the form is going away or the editor's
                    ' BindingContext is Nothing.
                    If IsDisposed OrElse Disposing OrElse ReferenceEquals(editor.BindingContext, Nothing) Then Return

                    Dim target As Control = If(EntryNextAvailableStop(rank, Not backward),
                                               EntryNextAvailableStop(rank, backward))
                    If target Is Nothing Then Return

                    Dim column As GridColumn = EntryColumnOf(target)
                    ' If the chosen target's column is not visible, it is scrolled into view and
                    ' the row is placed again before the focus moves.
                    If column IsNot Nothing AndAlso Not column.Visible Then
                        Try
                            GridView1.MakeColumnVisible(column)
                        Catch
                        End Try
                        QueueEntryRowPlacement()
                    End If
                    If target.CanFocus Then target.Select()
                End Sub, MethodInvoker))
        Catch
            ' If BeginInvoke throws, the flag is reset so later hops are not blocked.
            _entryHopQueued = False
        End Try
    End Sub

    Private Function EntryNextAvailableStop(fromRank As Integer, forward As Boolean) As Control
        ' Orders the stops by rank and uses fromRank as an index into that list, so ranks are
        ' expected to run from 0 to Count-1 with no gaps. Example: ranks 0 to 5, fromRank 2,
        ' backward: checks index 1, then 0, then returns Nothing.
        Dim ordered = From pair In _entryStopRanks
                      Order By pair.Value
        Dim stops As List(Of Control) = (From pair In ordered Select pair.Key).ToList()
        Dim step_ As Integer = If(forward, 1, -1)

        Dim i As Integer = fromRank + step_
        While i >= 0 AndAlso i < stops.Count
            Dim s As Control = stops(i)
            ' ItemBarcode is accepted whenever it can take focus, BtnSaveItem is never accepted,
            ' and every other stop must pass EntryIsStop for its column.
            If ReferenceEquals(s, ItemBarcode) Then
                If s.CanFocus Then Return s
            ElseIf Not ReferenceEquals(s, BtnSaveItem) AndAlso EntryIsStop(s, EntryColumnOf(s)) Then
                Return s
            End If
            i += step_
        End While

        Return Nothing
    End Function


    ' ════════════════════════════════════════════════════════════════════════
    ' تحد تقسيم العرض حسب المحتوى
    ' ════════════════════════════════════════════════════════════════════════
    Private Function EntryHeaderSignature(font As Font) As String
        ' The key joins the font name and size with each visible column's name, caption, MinWidth
        ' and MaxWidth, leaving out the index and Save columns. Changing which columns are
        ' visible, their order, captions or bounds changes the key.
        Dim sb As New StringBuilder()
        sb.Append(font.Name).Append(font.Size)
        For Each c As GridColumn In GridView1.VisibleColumns
            If ReferenceEquals(c, colGridIndex) OrElse ReferenceEquals(c, colEntrySave) Then Continue For
            sb.Append("|").Append(c.Name).Append(":").Append(c.GetCaption()).Append(":").Append(c.MinWidth).Append(":").Append(c.MaxWidth)
        Next
        Return sb.ToString()
    End Function

    Private Sub EnsureHeaderFit()
        ' A hidden form is not fitted; the pass runs on a later call once the form is visible.
        If Not Visible Then Return
        Dim font As Font = GridView1.PaintAppearance.HeaderPanel.GetFont()
        If String.Equals(EntryHeaderSignature(font), _entryHeaderSignature, StringComparison.Ordinal) Then
            Return
        End If

        ' BeginUpdate and EndUpdate group all the width changes into a single relayout.
        GridView1.BeginUpdate()
        Try
            For Each c As GridColumn In GridView1.VisibleColumns
                If ReferenceEquals(c, colGridIndex) OrElse ReferenceEquals(c, colEntrySave) Then
                    Continue For
                End If
                Dim caption As String = c.GetCaption()
                If String.IsNullOrWhiteSpace(caption) Then
                    Continue For
                End If

                Dim fit As EntryFitState = Nothing
                ' On the first visit the designed bounds are stored as the base. Later passes
                ' compare against the bounds they applied, so that changes made elsewhere can be
                ' noticed.
                If Not _entryFit.TryGetValue(c, fit) Then
                    fit = New EntryFitState With {
                        .BaseMin = c.MinWidth, .BaseMax = c.MaxWidth,
                        .AppliedMin = c.MinWidth, .AppliedMax = c.MaxWidth}
                    _entryFit(c) = fit
                ElseIf c.MinWidth <> fit.AppliedMin OrElse c.MaxWidth <> fit.AppliedMax Then
                    ' Something outside this pass changed the bounds: re-baseline.
                    fit.BaseMin = c.MinWidth
                    fit.BaseMax = c.MaxWidth
                End If

                ' Adds 14 px of padding to the caption width. Example: a caption 60 px wide gives
                ' 74; with BaseMin 50 and BaseMax 70, both MinWidth and MaxWidth become 74. A
                ' BaseMax of 0 stays 0.
                Dim ideal As Integer = TextRenderer.MeasureText(caption, font).Width + 14
                Dim desiredMin As Integer = Math.Max(fit.BaseMin, ideal)
                If ReferenceEquals(c, colItemName) Then
                    ' The item-name column gets a floor of 160 px at 96 DPI, scaled by the form's
                    ' DPI, for example 240 px at 144 DPI.
                    desiredMin = Math.Max(desiredMin, CInt(160 * DeviceDpiOf(Me) / 96))
                End If
                Dim desiredMax As Integer = If(fit.BaseMax > 0 AndAlso fit.BaseMax < ideal, ideal, fit.BaseMax)
                ' If the caption floor goes above the maximum, the maximum is raised to match.
                If desiredMax > 0 AndAlso desiredMin > desiredMax Then desiredMax = desiredMin

                ' Keep MinWidth <= MaxWidth at every intermediate step.
                If c.MaxWidth <> desiredMax AndAlso desiredMax > 0 AndAlso desiredMax < c.MinWidth Then
                    c.MinWidth = Math.Min(c.MinWidth, desiredMax)
                End If
                If c.MaxWidth <> desiredMax Then c.MaxWidth = desiredMax
                If c.MinWidth <> desiredMin Then c.MinWidth = desiredMin
                ' In non-auto column-width mode take the column up to its floor
                ' explicitly.
                If Not GridView1.OptionsView.ColumnAutoWidth AndAlso c.Width < c.MinWidth Then c.Width = c.MinWidth

                ' Stores what was applied, so the next pass can see whether anything outside it
                ' has changed these bounds.
                fit.AppliedMin = c.MinWidth
                fit.AppliedMax = c.MaxWidth
            Next
        Finally
            GridView1.EndUpdate()
        End Try

        ' The signature is taken after the changes, because it includes MinWidth and MaxWidth; the
        ' next call then returns early if nothing else has changed.
        _entryHeaderSignature = EntryHeaderSignature(font)
    End Sub

    Private Function EntryItemFirstColumn() As GridColumn
        ' When Sheet_ChFatoraBarcode is 1, the default-barcode column is the first item column;
        ' any other value picks the item ID column.
        Return If(Sheet_ChFatoraBarcode = 1, colDefultItemBarcode, colItemID)
    End Function

    Private Sub EntryRow_GeometryChanged(sender As Object, e As EventArgs)
        ' Any change in geometry only queues a placement; the merged callback does the work once
        ' layout has settled.
        QueueEntryRowPlacement()
    End Sub

    ' Column width distribution may rewrite the horizontal layout; pin the
    ' new row back into the viewport.
    Private Sub EntryRow_GridResized(sender As Object, e As EventArgs)
        ' Skipped in bar mode and before the row is ready.
        If _entryRowReady AndAlso Not _entryItemInBar AndAlso EntryRowWanted() Then
            ScrollEntryRowIntoViewQueued()
        End If
    End Sub

    ' A click on the new-item row: after the grid has finished its own click
    ' handling, move the keyboard cursor onto the entry editor.
    Private Sub EntryRow_GridMouseUp(sender As Object, e As MouseEventArgs)
        ' Ignored in bar mode, because the entry editors are not laid over the grid row then.
        If Not _entryRowReady OrElse _entryItemInBar OrElse IsDisposed OrElse Disposing Then
            Return
        End If

        Try
            ' Only clicks that land on the new-item row are handled.
            If GridView1.CalcHitInfo(e.Location).RowHandle <> GridControl.NewItemRowHandle Then
                Return
            End If

            BeginInvoke(CType(
                Sub()
                    If IsDisposed OrElse Disposing Then Return
                    ' Move the focused row off the new-item row first, then
                    ' focus the entry editor.
                    If GridView1.FocusedRowHandle = GridControl.NewItemRowHandle Then
                        ' With no data rows, last is -1 and the focused row becomes
                        ' InvalidRowHandle.
                        Dim last As Integer = GridView1.DataRowCount - 1
                        GridView1.FocusedRowHandle = If(last >= 0, last, GridControl.InvalidRowHandle)
                    End If
                    If ItemBarcode.CanFocus Then ItemBarcode.Select()
                End Sub, MethodInvoker))
        Catch
        End Try
    End Sub

    Private Sub EntryRow_RowCountChanged(sender As Object, e As EventArgs)
        ' A freshly inserted row sits before the new-item row; follow the
        ' creation scroll and the settled bounds.
        If Not _entryRowReady OrElse IsDisposed OrElse Disposing Then
            Return
        End If

        ' Only a growing row count scrolls, so that a new row does not push the entry row out of
        ' view. A shrinking count still queues a placement. _entryLastCount is updated on every
        ' call.
        Dim rowCount As Integer = GridView1.DataRowCount
        Dim grew As Boolean = rowCount > _entryLastCount
        _entryLastCount = rowCount

        If grew Then ScrollEntryRowIntoViewQueued()
        QueueEntryRowPlacement()
    End Sub

    Private Sub ScrollEntryRowIntoViewQueued()
        ' Uses its own queued flag, separate from placement, and runs visibility and placement
        ' together in one callback.
        If _entryScrollQueued OrElse Not IsHandleCreated Then Return
        _entryScrollQueued = True
        Try
            BeginInvoke(CType(
                Sub()
                    _entryScrollQueued = False
                    If IsDisposed OrElse Disposing Then Return
                    EnsureEntryRowVisible()
                    PlaceEntryRow()
                End Sub, MethodInvoker))
        Catch
            _entryScrollQueued = False
        End Try
    End Sub

    ' Scroll the new-item row at the bottom of the grid into view when it is
    ' not fully visible.
    Friend Sub EnsureEntryRowVisible()
        ' Does nothing unless the new-item row sits at the bottom and the view info is a
        ' GridViewInfo, since the row handle and its layout depend on both.
        If Not _entryRowReady OrElse _entryItemInBar OrElse
           GridView1.OptionsView.NewItemRowPosition <> NewItemRowPosition.Bottom OrElse
           Not TypeOf GridView1.GetViewInfo() Is GridViewInfo Then
            Return
        End If

        If GridView1.IsRowVisible(GridControl.NewItemRowHandle) <>
           RowVisibleState.Visible Then
            GridView1.MakeRowVisible(GridControl.NewItemRowHandle)
        End If
    End Sub

    ' ظهور صف الادخال — بعد القياس لا أثناءه
    Private Sub QueueEntryRowPlacement()
        ' Repeated requests before the callback runs add up to a single PlaceEntryRow call.
        If _entryPlaceQueued OrElse Not _entryRowReady OrElse IsDisposed OrElse
           Disposing OrElse Not IsHandleCreated Then Return
        _entryPlaceQueued = True
        Try
            BeginInvoke(CType(
                Sub()
                    _entryPlaceQueued = False
                    If IsDisposed OrElse Disposing Then Return
                    PlaceEntryRow()
                End Sub, MethodInvoker))
        Catch
            _entryPlaceQueued = False
        End Try
    End Sub

    ' ظهور صف الادخال — بعد القياس لا أثناءه
    Private Function EntryCellRects() As Dictionary(Of GridColumn, Rectangle)
        ' Returns Nothing when the new-item row is not at the bottom, has no row info, or has a
        ' cell that hangs below the rows area; Nothing therefore means the row is not fully shown.
        ' As a side effect it sets _entryIndicatorRect, and it sets _entryRowsArea only when it
        ' succeeds.
        Dim info As GridViewInfo = TryCast(GridView1.GetViewInfo(), GridViewInfo)
        If info Is Nothing OrElse GridView1.OptionsView.NewItemRowPosition <> NewItemRowPosition.Bottom Then
            Return Nothing
        End If

        Dim newItemRow As GridRowInfo = info.GetGridRowInfo(GridControl.NewItemRowHandle)
        If newItemRow Is Nothing Then Return Nothing
        ' The left edge of the cells follows the indicator of the new-item row;
        ' a hidden indicator column keeps an empty rect.
        _entryIndicatorRect = If(GridView1.OptionsView.ShowIndicator, newItemRow.IndicatorRect, Rectangle.Empty)

        Dim cells As New Dictionary(Of GridColumn, Rectangle)()
        Dim area As Rectangle = info.ViewRects.Rows

        ' Cut the indicator strip off the rows area.
        If Not _entryIndicatorRect.IsEmpty AndAlso area.Width > _entryIndicatorRect.Width Then
            ' An indicator in the right half of the area, as in right-to-left layout, is cut from
            ' the right side; otherwise it is cut from the left. Example: area from 0 to 800 with
            ' the indicator left edge at 780, which is past 400, gives a right edge of 780.
            If _entryIndicatorRect.Left > area.Left + area.Width \ 2 Then
                area = Rectangle.FromLTRB(area.Left, area.Top, Math.Min(area.Right, _entryIndicatorRect.Left), area.Bottom)
            Else
                area = Rectangle.FromLTRB(Math.Max(area.Left, _entryIndicatorRect.Right), area.Top, area.Right, area.Bottom)
            End If
        End If

        Dim cappedArea As Rectangle = area
        ' The other cells must not overlap the "Save" cell.
        Dim saveCell As GridCellInfo = If(colEntrySave.Visible,
            info.GetGridCellInfo(GridControl.NewItemRowHandle, colEntrySave),
            Nothing)
        If saveCell IsNot Nothing AndAlso saveCell.Bounds.Width > 0 AndAlso
           cappedArea.Width > saveCell.Bounds.Width Then
            ' The Save cell is taken out of the shared area by the same half-width test used for
            ' the indicator.
            If saveCell.Bounds.Left > cappedArea.Left + cappedArea.Width \ 2 Then
                cappedArea = Rectangle.FromLTRB(cappedArea.Left, cappedArea.Top, Math.Min(cappedArea.Right, saveCell.Bounds.Left), cappedArea.Bottom)
            Else
                cappedArea = Rectangle.FromLTRB(Math.Max(cappedArea.Left, saveCell.Bounds.Right), cappedArea.Top, cappedArea.Right, cappedArea.Bottom)
            End If
        End If

        For Each c As GridColumn In GridView1.VisibleColumns
            Dim cell As GridCellInfo = info.GetGridCellInfo(GridControl.NewItemRowHandle, c)
            If cell Is Nothing OrElse cell.Bounds.Width <= 0 OrElse cell.Bounds.Height <= 0 Then Continue For

            ' A cell hanging below the visible bottom edge of the rows area.
            If cell.Bounds.Bottom > area.Bottom Then
                Return Nothing
            End If

            ' The Save cell is clipped only to the rows area, while every other cell is clipped to
            ' cappedArea so it cannot overlap the Save cell.
            Dim shown As Rectangle = Rectangle.Intersect(cell.Bounds, If(ReferenceEquals(c, colEntrySave), area, cappedArea))
            ' Columns scrolled entirely out of the area get no entry in the result.
            If shown.Width <= 0 OrElse shown.Height <= 0 Then Continue For

            cells(c) = shown
        Next

        _entryRowsArea = area
        Return cells
    End Function

    ' -- القيمة القياسية 
    Private Shared Function EntryInset(cell As Rectangle) As Rectangle
        ' Shrinks width and height by one pixel each, keeping the same origin and never going
        ' below 1. Example: 100×20 becomes 99×19, and 1×1 stays 1×1.
        Return New Rectangle(cell.X, cell.Y, Math.Max(1, cell.Width - 1), Math.Max(1, cell.Height - 1))
    End Function

End Class
