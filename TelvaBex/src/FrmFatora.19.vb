Imports System.Globalization
Imports System.Math
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Partial Public Class FrmFatora
    Inherits XtraForm

#Region "Entry row overlay (inline item entry editors over the grid's entry row)"

    ' Lays the entry editors over the grid's entry row: collects each slot's
    ' cell rects, moves the one host over their union and places every slot
    ' inside it. Nothing wanted hides the overlays.
    Friend Sub PlaceEntryRow()
        ' _entryPlacing stops re-entry while bounds changes made below raise events that lead back
        ' here.
        If Not _entryRowReady OrElse _entryPlacing OrElse IsDisposed OrElse Disposing OrElse Not IsHandleCreated OrElse Not Visible Then Exit Sub
        ' While the grid is loading, no editor is moved; only the deferred flag is set.
        If _entryGridLoadingCount > 0 Then
            _entryDeferredForGrid = True
            Exit Sub
        End If
        _entryPlacing = True
        Dim multile As Boolean = False
        Dim beforeBounds As Rectangle = Rectangle.Empty
        Try
            ' While a line is being saved, no cells are collected, so the overlays hide.
            Dim cells = If(EntryRowWanted() AndAlso Not _entrySaveHiding, EntryCellRects(), Nothing)
            If cells Is Nothing OrElse cells.Count = 0 Then
                HideEntryOverlays()
                Exit Sub
            End If
            _entryRowHidden = False
            ' The last cells are rebuilt on every pass, so they only ever hold this pass's cells.
            _entryLastCells.Clear()
            For Each hb In cells
                _entryLastCells(hb.Key) = hb.Value
            Next
            ' Cell rects are relative to the grid; this offset moves them into this form's client
            ' coordinates. For example, box (10,20,300,24) with an offset of (5,40) gives a target
            ' of (15,60,300,24).
            Dim barOrigin = PointToClient(GridControl1.PointToScreen(Point.Empty))
            Dim saveOk As Boolean
            Dim saveCell As Rectangle
            saveOk = cells.TryGetValue(colEntrySave, saveCell)
            Dim pend As New List(Of KeyValuePair(Of EntrySlot, List(Of KeyValuePair(Of Control, Rectangle))))()
            For Each slot In _entrySlots
                Dim rects As New List(Of KeyValuePair(Of Control, Rectangle))()
                If slot.IsAdd Then
                    If saveOk Then rects.Add(New KeyValuePair(Of Control, Rectangle)(BtnSaveItem, EntryInset(saveCell)))
                Else
                    For Each pt In slot.Editors
                        Dim cellRect As Rectangle
                        If slot.IsItem Then
                            If _entryItemInBar Then Continue For
                            If Not EntryItemRect(cells, cellRect) Then Continue For
                        ElseIf pt.Value Is Nothing OrElse Not cells.TryGetValue(pt.Value, cellRect) OrElse Not EntryEditorOverlayable(pt.Key) Then
                            Continue For
                        End If
                        cellRect = EntryInset(cellRect)
                        rects.Add(New KeyValuePair(Of Control, Rectangle)(pt.Key, cellRect))
                    Next
                End If
                pend.Add(New KeyValuePair(Of EntrySlot, List(Of KeyValuePair(Of Control, Rectangle)))(slot, rects))
            Next
            Dim hostBox = Rectangle.Empty
            For Each bp In pend
                For Each pt In bp.Value
                    hostBox = If(hostBox.IsEmpty, pt.Value, Rectangle.Union(hostBox, pt.Value))
                Next
            Next
            If hostBox.IsEmpty Then
                HideEntryOverlays()
                Exit Sub
            End If
            Dim target = New Rectangle(hostBox.X + barOrigin.X, hostBox.Y + barOrigin.Y, hostBox.Width, hostBox.Height)
            ' Redraw is suspended only when the host will actually move. The old bounds are kept
            ' so the Finally block can repaint the area the host leaves.
            If EntryRowHost.IsHandleCreated AndAlso EntryRowHost.Bounds <> target Then
                beforeBounds = EntryRowHost.Bounds
                SetRedraw(EntryRowHost, False)
                multile = True
            End If
            If EntryRowHost.Bounds <> target Then EntryRowHost.SetBounds(target.X, target.Y, target.Width, target.Height)
            Dim hostRegion As Region = Nothing
            Dim hostArea As Long = 0
            For Each pb In pend
                PlaceEntrySlot(pb.Key, pb.Value, hostBox)
                For Each pt In pb.Value
                    ' Areas are summed as Long so that width times height cannot overflow Integer
                    ' on large or many rects.
                    hostArea += CLng(pt.Value.Width) * pt.Value.Height
                Next
            Next
            ' The item editor's span over the barcode cell changed without
            ' moving any rectangle this pass - repaint the barcode editor once
            If _entryItemSpansBarcode <> _entrySpanPainted Then
                _entrySpanPainted = _entryItemSpansBarcode
                If ItemBarcode.ContainsFocus Then ItemBarcode.Invalidate() Else ItemBarcode.RefreshDisplayTextNow()
            End If
            ' placed editors that don't fill the host's box leave gaps - the
            ' host region then covers only the placed rects
            If hostArea <> CLng(hostBox.Width) * hostBox.Height Then
                ' The region starts empty and gains each placed rect, shifted from grid
                ' coordinates into the host's own coordinates by subtracting the box origin.
                hostRegion = New Region(Rectangle.Empty)
                For Each pb In pend
                    For Each pt In pb.Value
                        hostRegion.Union(New Rectangle(pt.Value.X - hostBox.X, pt.Value.Y - hostBox.Y, pt.Value.Width, pt.Value.Height))
                    Next
                Next
            End If
            If hostRegion Is Nothing Then
                If EntryRowHost.Region IsNot Nothing Then EntryRowHost.Region = Nothing
            Else
                EntryRowHost.Region = hostRegion
            End If
        Catch ex As Exception
            ' Failures are recorded and swallowed; the Finally block still restores redraw and
            ' clears the guard.
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.PlaceEntryRow", "", Nothing)
        Finally
            If multile Then
                SetRedraw(EntryRowHost, True)
                EntryRowHost.Invalidate(True)
                ' repaint the host's old bounds on its parent too
                Dim owner = EntryRowHost.Parent
                If owner Is Nothing Then
                    owner = Me
                End If
                If Not beforeBounds.IsEmpty Then owner.Invalidate(beforeBounds, True)
            End If
            ' The guard is cleared in Finally, so a failed pass still leaves later placements
            ' possible.
            _entryPlacing = False
        End Try
        ' This runs after the re-entry guard is released, outside the Try.
        EntryRescueParkedFocus()
    End Sub

    ' The item slot's rect: the first item cell and the name cell joined when
    ' both are shown side by side and no item is entered; otherwise the name
    ' cell, else the first item cell, else nothing.
    Private Function EntryItemRect(cells As Dictionary(Of GridColumn, Rectangle), ByRef rect As Rectangle) As Boolean
        rect = Rectangle.Empty
        ' This is reset on every call; PlaceEntryRow compares it with _entrySpanPainted to repaint
        ' the barcode editor once per change.
        _entryItemSpansBarcode = False
        Dim nameCell, codeCell As Rectangle
        Dim hasName = cells.TryGetValue(EntryItemFirstColumn(), nameCell)
        Dim hasCode = cells.TryGetValue(colItemName, codeCell)
        _entryItemEmpty = OBJ.ToDec(ItemID.Text, Nothing) = 0
        ' A VisibleIndex difference of 1 means the two columns are adjacent, so their union is one
        ' contiguous rect.
        If hasName AndAlso hasCode AndAlso _entryItemEmpty AndAlso Math.Abs(EntryItemFirstColumn().VisibleIndex - colItemName.VisibleIndex) = 1 Then
            rect = Rectangle.Union(nameCell, codeCell)
            _entryItemSpansBarcode = True
            Return True
        ElseIf hasCode Then
            rect = codeCell
            Return True
        ElseIf hasName Then
            rect = nameCell
            Return True
        End If
        Return False
    End Function

    ' Places one slot's container over the union of its placements and each
    ' editor inside it; a slot without placements parks off-frame.
    Private Sub PlaceEntrySlot(slot As EntrySlot, placements As List(Of KeyValuePair(Of Control, Rectangle)), hostBox As Rectangle)
        If slot.IsItem AndAlso _entryItemInBar Then Exit Sub
        If placements.Count = 0 Then
            ' Parked controls keep at least a 1x1 size and are moved only when not already parked,
            ' which avoids repeated layout.
            If slot.Container.Left <> EntryOffscreenX Then slot.Container.SetBounds(EntryOffscreenX, 0, Max(1, slot.Container.Width), Max(1, slot.Container.Height))
            Exit Sub
        End If
        Dim first = placements(0)
        Dim containerRect = first.Value
        Dim snap As Long = 0
        For Each pt In placements
            containerRect = Rectangle.Union(containerRect, pt.Value)
            snap += CLng(pt.Value.Width) * pt.Value.Height
        Next
        Dim target = New Rectangle(containerRect.X - hostBox.X, containerRect.Y - hostBox.Y, containerRect.Width, containerRect.Height)
        If slot.Container.Bounds <> target Then slot.Container.SetBounds(target.X, target.Y, target.Width, target.Height)
        ' This uses the same area test as the host, in container coordinates; a container whose
        ' editors fully cover it drops any region it had.
        If snap <> CLng(containerRect.Width) * containerRect.Height Then
            Dim containerRegion As New Region(Rectangle.Empty)
            For Each pt In placements
                containerRegion.Union(New Rectangle(pt.Value.X - containerRect.X, pt.Value.Y - containerRect.Y, pt.Value.Width, pt.Value.Height))
            Next
            slot.Container.Region = containerRegion
        ElseIf slot.Container.Region IsNot Nothing Then
            slot.Container.Region = Nothing
        End If
        For Each ed In slot.Editors
            Dim rc As Rectangle = Rectangle.Empty
            Dim hasRc As Boolean = False
            For Each pt In placements
                If ReferenceEquals(pt.Key, ed.Key) Then rc = pt.Value : hasRc = True : Exit For
            Next
            Dim editor = ed.Key
            If Not hasRc Then
                ' an editor without a placement parks off-frame, and so does
                ' its own host when that isn't the slot's container
                If editor.Left <> EntryOffscreenX Then editor.SetBounds(EntryOffscreenX, 0, Max(1, editor.Width), Max(1, editor.Height))
                Dim host = editor.Parent
                If host IsNot Nothing AndAlso Not ReferenceEquals(host, slot.Container) Then
                    If host.Left <> EntryOffscreenX Then host.SetBounds(EntryOffscreenX, 0, Max(1, host.Width), Max(1, host.Height))
                End If
                Continue For
            End If
            Dim local = New Rectangle(rc.X - containerRect.X, rc.Y - containerRect.Y, rc.Width, rc.Height)
            Dim parent = editor.Parent
            ' An editor wrapped in its own parent: the parent takes the rect and the editor fills
            ' it from (0,0).
            If parent IsNot Nothing AndAlso Not ReferenceEquals(parent, slot.Container) Then
                If parent.Bounds <> local Then parent.SetBounds(local.X, local.Y, local.Width, local.Height)
                If editor.Bounds <> New Rectangle(0, 0, local.Width, local.Height) Then editor.SetBounds(0, 0, local.Width, local.Height)
            Else
                If editor.Bounds <> local Then editor.SetBounds(local.X, local.Y, local.Width, local.Height)
            End If
        Next
    End Sub

    Private Sub HideEntryOverlays()
        ' Hiding runs once; PlaceEntryRow clears _entryRowHidden again when it finds cells to
        ' place.
        If _entryRowHidden Then Exit Sub
        _entryRowHidden = True
        _entryLastCells.Clear()
        If EntryRowHost.Left <> EntryOffscreenX Then EntryRowHost.SetBounds(EntryOffscreenX, 0, Max(1, EntryRowHost.Width), Max(1, EntryRowHost.Height))
    End Sub

    ' Hides the overlays while a line is being saved and repaints the
    ' grid's new-item row.
    Private Sub EntryBeginSaveHide()
        If _entrySaveHiding OrElse Not _entryRowReady OrElse _entryItemInBar OrElse _entryRowHidden OrElse IsDisposed OrElse Disposing Then Exit Sub
        ' The flag is set before hiding, so any placement during the save sees no cells and stays
        ' hidden.
        _entrySaveHiding = True
        HideEntryOverlays()
        Try
            GridView1.InvalidateRow(GridControl.NewItemRowHandle)
        Catch
        End Try
    End Sub

    Private Sub EntryEndSaveHide()
        If Not _entrySaveHiding Then Exit Sub
        ' The flag is cleared before PlaceEntryRow is called, otherwise that call would hide the
        ' overlays again. It is cleared even when the form is being disposed.
        _entrySaveHiding = False
        If IsDisposed OrElse Disposing Then Exit Sub
        Try
            GridView1.InvalidateRow(GridControl.NewItemRowHandle)
            PlaceEntryRow()
            ScrollEntryRowIntoViewQueued()
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.EntryEndSaveHide", "", Nothing)
        End Try
    End Sub

    ' Whether invoice lines may be deleted: the entry row is built, the delete
    ' button is enabled and the document isn't marked deleted
    Private Function EntryCanDeleteLines() As Boolean
        Return _entryRowReady AndAlso Not IsDisposed AndAlso Not Disposing AndAlso
               BtnDeleteItem.Enabled AndAlso Not DeletedDocumentLable.Visible
    End Function

    ' The delete state changed - repaint the grid's glyphs
    Private Sub EntryRow_DeleteStateChanged(sender As Object, e As EventArgs)
        If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then Exit Sub
        GridControl1.Invalidate()
    End Sub

    ' Whether the marble dimensions button is shown on the bar
    Private Function EntryMarbleButtonShown() As Boolean
        Return BarMarbleDimensions IsNot Nothing AndAlso BarMarbleDimensions.Visibility = BarItemVisibility.Always
    End Function

    Private Function EntrySaveColumnTargetWidth() As Integer
        ' the marble button widens the cell by 28 logical pixels beside the
        ' delete button
        Return CInt((EntrySaveColumnWidth + If(EntryMarbleButtonShown(), 28, 0)) * DeviceDpiOf(Me) / 96)
    End Function

    ' Re-fits the save column when its wanted width changed
    Private Sub EntryRefreshSaveColumnWidth()
        If Not _entryRowReady OrElse IsDisposed OrElse Disposing OrElse colEntrySave Is Nothing OrElse colEntrySave.View Is Nothing Then Exit Sub
        Dim target = EntrySaveColumnTargetWidth()
        ' The column is rebuilt only when its width differs from the wanted one.
        If colEntrySave.Width <> target Then
            EnsureEntrySaveColumn(True)
            GridControl1.Invalidate()
        End If
    End Sub

    ' Splits the glyph cell into the delete region and, when the marble button
    ' is shown, the marble region; without it the delete region is the whole cell
    Friend Shared Sub EntryGlyphRegions(cell As Rectangle, dpi As Integer, outerIsLeft As Boolean, withMarble As Boolean, ByRef deleteRegion As Rectangle, ByRef marbleRegion As Rectangle)
        If Not withMarble Then
            deleteRegion = cell
            marbleRegion = Rectangle.Empty
            Return
        End If
        ' The delete part keeps its dpi-scaled base width, capped at the cell width; the marble
        ' part gets the remainder, which may be zero.
        Dim deleteWidth = Min(cell.Width, CInt(EntrySaveColumnWidth * dpi / 96))
        Dim marbleWidth = cell.Width - deleteWidth
        ' The delete glyph takes the side of the cell nearer the grid's outer edge.
        If outerIsLeft Then
            deleteRegion = New Rectangle(cell.Left, cell.Top, deleteWidth, cell.Height)
            marbleRegion = New Rectangle(cell.Left + deleteWidth, cell.Top, marbleWidth, cell.Height)
        Else
            marbleRegion = New Rectangle(cell.Left, cell.Top, marbleWidth, cell.Height)
            deleteRegion = New Rectangle(cell.Left + marbleWidth, cell.Top, deleteWidth, cell.Height)
        End If
    End Sub

    ' The glyph square centered in a glyph region, capped at dpi-scaled size
    Friend Shared Function EntryGlyphSquare(region As Rectangle, dpi As Integer) As Rectangle
        ' The side is the shorter region side less 8, capped at 18 logical pixels. For example, a
        ' 40x24 region at 96 DPI gives min(16,18) = 16, centered at offsets (12,4). At 192 DPI the
        ' cap is 36.
        Dim side = Min(Min(region.Width, region.Height) - 8, CInt(18 * dpi / 96))
        ' Regions too small for an 8-pixel glyph draw nothing.
        If side < 8 Then Return Rectangle.Empty
        Return New Rectangle(region.Left + (region.Width - side) \ 2, region.Top + (region.Height - side) \ 2, side, side)
    End Function

    ' Whether a grid cell rect lies on the left half of the grid
    Private Function EntryCellIsOuterLeft(cell As Rectangle) As Boolean
        Return cell.Left + cell.Width \ 2 < GridControl1.ClientSize.Width \ 2
    End Function

    ' Whether the row shows the marble glyph: the button is shown and the row
    ' is a saved line that is neither a gift line nor a production line
    Private Function EntryRowShowsMarbleGlyph(rowHandle As Integer) As Boolean
        ' Negative handles, such as the new-item row, never show the marble glyph.
        If rowHandle < 0 OrElse Not EntryMarbleButtonShown() Then Return False
        Dim row = GridView1.GetDataRow(rowHandle)
        ' A line without an IDNumber column, or with IDNumber at 0 or below, is not a saved line.
        If row Is Nothing OrElse Not row.Table.Columns.Contains("IDNumber") OrElse OBJ.ToDec(row("IDNumber"), Nothing) <= 0D Then Return False
        If row.Table.Columns.Contains("GiftOfIDNumber") AndAlso OBJ.ToDec(row("GiftOfIDNumber"), Nothing) > 0D Then Return False
        If row.Table.Columns.Contains("IsEntajRow") AndAlso OBJ.ToDec(row("IsEntajRow"), Nothing) = 1D Then Return False
        Return True
    End Function

    ' Whether the row already carries a marble group
    Private Function EntryRowHasMarbleGroup(rowHandle As Integer) As Boolean
        Dim row = GridView1.GetDataRow(rowHandle)
        Return row IsNot Nothing AndAlso row.Table.Columns.Contains("MarbleGroupID") AndAlso Not row.IsNull("MarbleGroupID")
    End Function

    ' The bounds of the row's save-column cell
    Private Function EntryCellBounds(rowHandle As Integer) As Rectangle
        Dim vi = TryCast(GridView1.GetViewInfo(), GridViewInfo)
        If vi Is Nothing Then Return Rectangle.Empty
        Dim ci = vi.GetGridCellInfo(rowHandle, colEntrySave)
        If ci Is Nothing Then Return Rectangle.Empty
        Return ci.Bounds
    End Function

    ' The glyph of the save column under the point; rowHandle gets the row hit
    Private Function EntryGlyphAt(location As Point, ByRef rowHandle As Integer) As EntryGlyphKind
        rowHandle = -1
        Dim hit = GridView1.CalcHitInfo(location)
        If Not hit.InRowCell OrElse hit.RowHandle < 0 OrElse Not ReferenceEquals(hit.Column, colEntrySave) Then Return EntryGlyphKind.None
        rowHandle = hit.RowHandle
        Dim cell = EntryCellBounds(hit.RowHandle)
        ' Without cell bounds, the whole cell counts as the delete glyph.
        If cell.IsEmpty Then Return EntryGlyphKind.Delete
        Dim withMarble = EntryMarbleButtonShown()
        Dim stamp, marbleRegion As Rectangle
        EntryGlyphRegions(cell, DeviceDpiOf(Me), EntryCellIsOuterLeft(cell), withMarble, stamp, marbleRegion)
        ' A click on the marble part of a row that has no marble glyph hits nothing, rather than
        ' delete.
        If withMarble AndAlso marbleRegion.Contains(location) Then
            Return If(EntryRowShowsMarbleGlyph(hit.RowHandle), EntryGlyphKind.Marble, EntryGlyphKind.None)
        End If
        Return EntryGlyphKind.Delete
    End Function

    ' The dimmed marble glyph for rows without a marble group - the SVG
    ' rendered and drawn at reduced alpha; cached per size, skin and palette
    Private Function EntryDimmedMarbleBitmap(svg As SvgImage, size As Integer) As Bitmap
        Dim key = size.ToString(CultureInfo.InvariantCulture) & "|" & GridControl1.LookAndFeel.ActiveSkinName & "|" & GridControl1.LookAndFeel.ActiveSvgPaletteName
        ' This is a single-entry cache keyed by size, skin and palette; a change of any of them
        ' rebuilds the bitmap.
        If _entryMarbleDimBitmap IsNot Nothing AndAlso String.Equals(key, _entryMarbleDimKey, StringComparison.Ordinal) Then Return _entryMarbleDimBitmap
        Dim palette = SvgPaletteHelper.GetSvgPalette(GridControl1.LookAndFeel, ObjectState.Normal)
        Dim draw = SvgBitmap.Create(svg).Render(New Size(size, size), palette, DefaultBoolean.Default, DefaultBoolean.Default)
        Dim bmp As New Bitmap(size, size, Imaging.PixelFormat.Format32bppArgb)
        Using g = Graphics.FromImage(bmp)
            Dim cm As New Imaging.ColorMatrix()
            ' Matrix33 scales alpha, so the glyph is drawn at 45% opacity.
            cm.Matrix33 = 0.45F
            Using attr As New Imaging.ImageAttributes()
                attr.SetColorMatrix(cm, Imaging.ColorMatrixFlag.[Default], Imaging.ColorAdjustType.Bitmap)
                g.DrawImage(draw, New Rectangle(0, 0, size, size), 0, 0, draw.Width, draw.Height, GraphicsUnit.Pixel, attr)
            End Using
        End Using
        draw.Dispose()
        ' The old bitmap is disposed only after its replacement is built.
        If _entryMarbleDimBitmap IsNot Nothing Then _entryMarbleDimBitmap.Dispose()
        _entryMarbleDimBitmap = bmp
        _entryMarbleDimKey = key
        Return bmp
    End Function

    Private Sub EntryDrawDeleteGlyph(e As RowCellCustomDrawEventArgs)
        Dim deleteReady = EntryCanDeleteLines()
        Dim deleteImage = BarDeleteInvoiceLine.ImageOptions.SvgImage
        Dim marbleVisible = EntryMarbleButtonShown()
        ' the marble glyph shows only on rows that may carry a marble group
        Dim marbleImage = If(marbleVisible AndAlso EntryRowShowsMarbleGlyph(e.RowHandle), BarMarbleDimensions.ImageOptions.SvgImage, Nothing)
        ' When there is nothing to draw, Handled stays False and the grid paints the cell itself.
        If (Not deleteReady OrElse deleteImage Is Nothing) AndAlso marbleImage Is Nothing Then Exit Sub
        ' The cell background is painted first, and the glyphs on top of it.
        e.DefaultDraw()
        Dim deleteRegion, marbleRegion As Rectangle
        ' The split follows whether the button is shown, not this row, so the delete glyph keeps
        ' the same place on every row.
        EntryGlyphRegions(e.Bounds, DeviceDpiOf(Me), EntryCellIsOuterLeft(e.Bounds), marbleVisible, deleteRegion, marbleRegion)
        Dim palette = SvgPaletteHelper.GetSvgPalette(GridControl1.LookAndFeel, ObjectState.Normal)
        If deleteReady AndAlso deleteImage IsNot Nothing Then
            Dim deleteSquare = EntryGlyphSquare(deleteRegion, DeviceDpiOf(Me))
            If Not deleteSquare.IsEmpty Then e.Cache.DrawSvgImage(deleteImage, deleteSquare, palette)
        End If
        If marbleImage IsNot Nothing Then
            Dim marbleSquare = EntryGlyphSquare(marbleRegion, DeviceDpiOf(Me))
            If Not marbleSquare.IsEmpty Then
                If EntryRowHasMarbleGroup(e.RowHandle) Then
                    e.Cache.DrawSvgImage(marbleImage, marbleSquare, palette)
                Else
                    ' The bitmap is already the square's size, so it is drawn unscaled.
                    e.Graphics.DrawImageUnscaled(EntryDimmedMarbleBitmap(marbleImage, marbleSquare.Width), marbleSquare.Location)
                End If
            End If
        End If
        ' This stops the grid from painting the cell again over the glyphs.
        e.Handled = True
    End Sub

#End Region

End Class
