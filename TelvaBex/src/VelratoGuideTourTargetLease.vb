' Resolves the on-screen target of one guided-tour step under a root control (the root itself, a
' named control, a DevExpress or ToolStrip bar item, a grid or tree column, a tab page, or a tile)
' and hooks the events that invoke the done callback when the expected user action happens. The
' constructor runs Resolve once and records any failure in _constructionStatus. Each ScreenBounds
' call then re-checks that the target still resolves, computes clipped screen bounds and sets
' Status. Tab and tile bounds only become known when DevExpress paints them, so draw handlers
' cache them and resize or data changes clear the caches. Dispose unhooks everything Resolve
' attached.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraTab
Imports DevExpress.XtraTreeList

Friend NotInheritable Class VelratoGuideTourTargetLease
	Implements IDisposable

	Private ReadOnly _context As VelratoGuideTourContext
	Private ReadOnly _step As SilaGuideTourStep
	Private ReadOnly _done As Action
	''' <summary>
	''' Control whose visibility and coordinates gate ScreenBounds: the found control, the owner for
	''' bar steps, the hosting GridControl or TreeList for columns, the XtraTabControl for tabs, and
	''' the GridControl for tiles.
	''' </summary>
	Private _control As Control
	Private _bar As BarItem
	Private _menuTarget As VelratoGuideToolStripTarget
	Private _dxPopupTarget As SilaGuideDxPopupTarget
	Private _popupOpenWitness As SilaGuideDxPopupOpenWitness
	Private _link As BarItemLink
	Private _grid As GridView
	Private _column As DevExpress.XtraGrid.Columns.GridColumn
	Private _tree As TreeList
	Private _treeColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
	Private _tabs As XtraTabControl
	Private _page As XtraTabPage
	Private _tiles As DevExpress.XtraGrid.Views.Tile.TileView
	''' <summary>
	''' Header rectangles in _tabs client coordinates, filled only by ObserveTab while headers
	''' paint; empty until the first paint after a clear.
	''' </summary>
	Private ReadOnly _tabBounds As New Dictionary(Of XtraTabPage, Rectangle)
	''' <summary>
	''' Tile rectangles keyed by the TileKey text, filled by ObserveTile during drawing and compared
	''' ordinally.
	''' </summary>
	Private ReadOnly _tileBounds As New Dictionary(Of String, Rectangle)(StringComparer.Ordinal)
	Private _disposed As Boolean
	''' <summary>
	''' Empty means resolution succeeded; any other value short-circuits every ScreenBounds call,
	''' including the RevealError that TryRevealOffscreen can store later.
	''' </summary>
	Private _constructionStatus As String = String.Empty
	''' <summary>
	''' Reset and recomputed by each ScreenBounds call; ObserveTile can also overwrite it between
	''' calls.
	''' </summary>
	Friend Property Status As String = "UnresolvedTarget"
	''' <summary>
	''' Set once TryRevealOffscreen gets past its waiting checks, so scrolling is attempted at most
	''' once per lease.
	''' </summary>
	Private _revealAttempted As Boolean
	Friend ReadOnly Property AnchorControl As Control
		Get
			' ToolStrip targets supply their own anchor; every other kind anchors to _control.
			Return If(_menuTarget Is Nothing, _control, _menuTarget.Anchor)
		End Get
	End Property
	Friend ReadOnly Property NativePopupSurface As Control
		Get
			' A DevExpress popup surface is returned unconditionally, while a ToolStrip popup
			' surface counts only once its item has non-empty bounds.
			If _dxPopupTarget IsNot Nothing Then Return _dxPopupTarget.PopupSurface
			If _menuTarget Is Nothing OrElse _menuTarget.Bounds().IsEmpty Then Return Nothing
			Return _menuTarget.PopupSurface
		End Get
	End Property
	Friend ReadOnly Property MaskArea As Rectangle
		Get
			Dim surface As Control = NativePopupSurface
			If surface IsNot Nothing Then
				' A popup is masked only where its screen rectangle overlaps the working area of
				' its monitor; without a popup the mask is the root's client area in screen
				' coordinates.
				Return Rectangle.Intersect(surface.RectangleToScreen(surface.ClientRectangle),
										   Screen.FromControl(surface).WorkingArea)
			End If
			Return _context.Root.RectangleToScreen(_context.Root.ClientRectangle)
		End Get
	End Property
	Friend ReadOnly Property ContextRoot As Control
		Get
			Return _context.Root
		End Get
	End Property
	''' <summary>
	''' Any exception while resolving becomes UnsupportedTargetApi. If resolution set no status, a
	''' non-explanation step with no _control, or a bar step with neither a DevExpress item nor a
	''' ToolStrip target, becomes UnresolvedTarget.
	''' </summary>
	Friend Sub New(context As VelratoGuideTourContext, step1 As SilaGuideTourStep, done As Action)
		_context = context : _step = step1 : _done = done
		Try
			Resolve()
			If _constructionStatus = String.Empty AndAlso
			   _step.TargetKind <> "explanation" AndAlso (_control Is Nothing OrElse
			   (_step.TargetKind = "bar" AndAlso _bar Is Nothing AndAlso _menuTarget Is Nothing)) Then _constructionStatus = "UnresolvedTarget"
		Catch
			_constructionStatus = "UnsupportedTargetApi"
		End Try
	End Sub

	Private Function TargetName() As String
		' An empty TargetName falls back to ControlName.
		Return If(_step.TargetName = String.Empty, _step.ControlName, _step.TargetName)
	End Function

	''' <summary>
	''' Gathers views from every GridControl under root; an empty ViewName accepts all views,
	''' otherwise the names must match ordinally.
	''' </summary>
	Private Function Views(root As Control) As List(Of DevExpress.XtraGrid.Views.Base.BaseView)
		Dim matches As New List(Of DevExpress.XtraGrid.Views.Base.BaseView)
		For Each grid In SilaGuideTourTargets.Descendants(root).OfType(Of DevExpress.XtraGrid.GridControl)()
			For Each view As DevExpress.XtraGrid.Views.Base.BaseView In grid.ViewCollection
				If _step.ViewName = String.Empty OrElse String.Equals(view.Name, _step.ViewName, StringComparison.Ordinal) Then matches.Add(view)
			Next
		Next
		Return matches
	End Function

	Private Sub Resolve()
		Dim root As Control = _context.Root
		' An empty OwnerControl means the search starts at the root itself.
		Dim owner As Control = If(_step.OwnerControl = String.Empty, root, SilaGuideTourTargets.FindControl(root, _step.OwnerControl))
		If owner Is Nothing Then _constructionStatus = "UnresolvedOwner" : Return
		Select Case _step.TargetKind
			' Explanation steps point at the root and hook no completion events.
			Case "explanation" : _control = root : Return
			' A missing control leaves _control Nothing, which the constructor turns into
			' UnresolvedTarget.
			Case "control" : _control = SilaGuideTourTargets.FindControl(owner, TargetName()) : If _control Is Nothing Then Return
				If _step.Expect = "click" Then AddHandler _control.Click, AddressOf ControlDone
				' Text steps complete on Leave, and ControlDone invokes done only if the text is
				' not blank.
				If _step.Expect = "text" Then AddHandler _control.Leave, AddressOf ControlDone
				If _step.Expect = "popup" Then
					' The popup witness receives the done callback directly; a Nothing result
					' marks the step unresolved.
					_popupOpenWitness = SilaGuideDxPopupOpenWitness.Create(owner, _control, _step.MenuPath, _done)
					If _popupOpenWitness Is Nothing Then _constructionStatus = "UnresolvedTarget" : Return
				End If
			' The owner stands in as _control, so a hidden owner makes ScreenBounds report
			' WaitingForState.
			Case "bar" : _control = owner
				If _step.BarProvider = "toolstrip" Then _menuTarget = VelratoGuideToolStripTarget.Create(owner, _step.MenuPath, TargetName(), _step.Expect = "click", _done, _constructionStatus) : Return
				' Any provider other than toolstrip or devexpress ends with UnresolvedTarget.
				If _step.BarProvider = "devexpress" Then
					Dim bars As List(Of BarItem) = SilaGuideTourTargets.NamedBars(owner, TargetName())
					' Exactly one named item is required: two items with the same name give
					' AmbiguousTarget and leave _bar Nothing.
					If bars.Count = 1 Then _bar = bars(0)
					If bars.Count > 1 Then _constructionStatus = "AmbiguousTarget"
					If _bar IsNot Nothing AndAlso _step.Expect = "click" Then AddHandler _bar.ItemClick, AddressOf BarDone
					' With a non-empty MenuPath, bounds and status come from the popup helper
					' rather than from the item's links.
					If _step.MenuPath IsNot Nothing AndAlso _step.MenuPath.Length > 0 Then _dxPopupTarget = SilaGuideDxPopupTarget.Create(owner, _step.MenuPath, TargetName(), _constructionStatus) : Return
				Else : _constructionStatus = "UnresolvedTarget" : Return
				End If
			Case "column"
				Dim gridMatches As New List(Of Tuple(Of GridView, DevExpress.XtraGrid.Columns.GridColumn))
				For Each grid As GridView In Views(owner).OfType(Of GridView)()
					For Each column As DevExpress.XtraGrid.Columns.GridColumn In grid.Columns
						' A non-empty FieldName matches on the column's field; otherwise the
						' column Name must equal TargetName.
						If (_step.FieldName <> String.Empty AndAlso column.FieldName = _step.FieldName) OrElse
						   (_step.FieldName = String.Empty AndAlso column.Name = TargetName()) Then gridMatches.Add(Tuple.Create(grid, column))
					Next
				Next
				Dim treeMatches As New List(Of Tuple(Of TreeList, DevExpress.XtraTreeList.Columns.TreeListColumn))
				For Each tree As TreeList In SilaGuideTourTargets.Descendants(owner).OfType(Of TreeList)()
					' TreeLists are filtered by ViewName here, because Views only covers grid
					' views.
					If _step.ViewName = String.Empty OrElse tree.Name = _step.ViewName Then
						For Each column As DevExpress.XtraTreeList.Columns.TreeListColumn In tree.Columns
							If (_step.FieldName <> String.Empty AndAlso column.FieldName = _step.FieldName) OrElse
							   (_step.FieldName = String.Empty AndAlso column.Name = TargetName()) Then treeMatches.Add(Tuple.Create(tree, column))
						Next
					End If
				Next
				' Grid and tree matches are counted together, so one grid column plus one tree
				' column with the same field gives AmbiguousTarget; zero matches leave _control
				' Nothing.
				If gridMatches.Count + treeMatches.Count <> 1 Then
					If gridMatches.Count + treeMatches.Count > 1 Then _constructionStatus = "AmbiguousTarget"
					Return
				End If
				If gridMatches.Count = 1 Then
					' _control becomes the hosting GridControl, so header rectangles and mouse
					' positions are in its client coordinates.
					_grid = gridMatches(0).Item1 : _column = gridMatches(0).Item2 : _control = _grid.GridControl
				Else
					_tree = treeMatches(0).Item1 : _treeColumn = treeMatches(0).Item2 : _control = _tree
				End If
				' Clicks are detected on MouseUp of the host, and ColumnDone hit-tests to confirm
				' the header.
				If _step.Expect = "click" Then AddHandler _control.MouseUp, AddressOf ColumnDone
				Return
			Case "tab"
				Dim matches As List(Of XtraTabPage) = SilaGuideTourTargets.Descendants(owner).OfType(Of XtraTabPage)().
					Where(Function(p) p.Name = TargetName()).ToList()
				If matches.Count <> 1 Then
					If matches.Count > 1 Then _constructionStatus = "AmbiguousTarget"
					Return
				End If
				' A page whose parent is not an XtraTabControl leaves _control Nothing and ends as
				' UnresolvedTarget.
				_page = matches(0) : _tabs = TryCast(_page.Parent, XtraTabControl) : _control = _tabs
				If _tabs Is Nothing Then Return
				' Header rectangles are captured during painting; the Invalidate below forces a
				' paint so the cache can fill.
				AddHandler _tabs.CustomDrawTabHeader, AddressOf ObserveTab
				AddHandler _tabs.SizeChanged, AddressOf InvalidateBounds
				If _step.Expect = "click" Then AddHandler _tabs.SelectedPageChanged, AddressOf TabDone
				_tabs.Invalidate() : Return
			Case "tile"
				' Exactly one TileView must match; the individual tile is chosen later by row key.
				Dim matches As List(Of DevExpress.XtraGrid.Views.Tile.TileView) = Views(owner).OfType(Of DevExpress.XtraGrid.Views.Tile.TileView)().ToList()
				If matches.Count <> 1 Then
					If matches.Count > 1 Then _constructionStatus = "AmbiguousTarget"
					Return
				End If
				_tiles = matches(0) : _control = _tiles.GridControl
				AddHandler _tiles.CustomDrawTile, AddressOf ObserveTile
				AddHandler _control.SizeChanged, AddressOf InvalidateBounds
				AddHandler _tiles.DataSourceChanged, AddressOf InvalidateBounds
				If _step.Expect = "click" Then AddHandler _tiles.ItemClick, AddressOf TileDone
				' Forces a repaint so ObserveTile populates _tileBounds.
				_control.Invalidate() : Return
			Case Else
				_constructionStatus = "UnknownTargetKind"
		End Select
	End Sub

	''' <summary>
	''' Called when the clipped bounds are empty. Returns empty when nothing is left to try, a
	''' waiting status that leaves _revealAttempted unset so a later call retries, RevealPending
	''' after scrolling, or RevealError.
	''' </summary>
	Private Function TryRevealOffscreen() As String
		If _revealAttempted OrElse _control Is Nothing OrElse _control.IsDisposed Then Return String.Empty
		If Not _control.Visible Then Return "WaitingForState"
		' An open editor in any grid under the root blocks scrolling, not only one in the target
		' grid.
		For Each grid In SilaGuideTourTargets.Descendants(_context.Root).OfType(Of DevExpress.XtraGrid.GridControl)()
			If grid.ViewCollection.Cast(Of DevExpress.XtraGrid.Views.Base.BaseView)().Any(Function(view) view.IsEditing) Then Return "WaitingForEditorExit"
		Next
		If _tree IsNot Nothing AndAlso _tree.ActiveEditor IsNot Nothing Then Return "WaitingForEditorExit"
		_revealAttempted = True
		Try
			Dim changed As Boolean = False
			If _step.TargetKind = "column" Then
				' Only a visible column with headers shown can be scrolled to; otherwise only the
				' ancestor scroll below is tried.
				If _grid IsNot Nothing AndAlso _column IsNot Nothing AndAlso _column.Visible AndAlso _grid.OptionsView.ShowColumnHeaders Then
					_grid.MakeColumnVisible(_column) : changed = True
				ElseIf _tree IsNot Nothing AndAlso _treeColumn IsNot Nothing AndAlso _treeColumn.Visible AndAlso _tree.OptionsView.ShowColumns Then
					_tree.MakeColumnVisible(_treeColumn) : changed = True
				End If
			ElseIf _step.TargetKind = "tile" Then
				If _tiles IsNot Nothing Then
					Dim key As String = If(_step.RowKey = String.Empty, TargetName(), _step.RowKey)
					Dim [handles] As New List(Of Integer)
					' Walks visible indices 0 to DataRowCount - 1 and maps each to a row handle;
					' negative handles are skipped.
					For index As Integer = 0 To _tiles.DataRowCount - 1
						Dim handle As Integer = _tiles.GetVisibleRowHandle(index)
						If handle >= 0 AndAlso TileKey(handle) = key Then [handles].Add(handle)
					Next
					' _revealAttempted is already set at this point, so a tile that is missing or
					' duplicated here is not scrolled on later calls.
					If [handles].Count <> 1 Then Return If([handles].Count > 1, "AmbiguousTarget", "WaitingForState")
					_tiles.MakeRowVisible([handles](0))
					' Scrolling moves tiles, so cached rectangles are dropped until the next
					' paint.
					_tileBounds.Clear()
					changed = True
				End If
			ElseIf _step.TargetKind = "tab" Then
				If _tabs IsNot Nothing AndAlso _page IsNot Nothing AndAlso _page.PageVisible Then _tabBounds.Clear() : _tabs.MakePageVisible(_page) : changed = True
			End If
			' Climbs from the target through its ancestors, asking each auto-scrolling container
			' to bring _control into view. It stops after the root, or at the top of the chain if
			' the root is not an ancestor.
			Dim current As Control = _control
			While current.Parent IsNot Nothing
				Dim parent As Control = current.Parent
				Dim devExpressScrollable As XtraScrollableControl = TryCast(parent, XtraScrollableControl)
				If devExpressScrollable IsNot Nothing Then
					If devExpressScrollable.AutoScroll Then devExpressScrollable.ScrollControlIntoView(_control) : changed = True
				Else
					Dim scrollable As ScrollableControl = TryCast(parent, ScrollableControl)
					If scrollable IsNot Nothing AndAlso scrollable.AutoScroll Then scrollable.ScrollControlIntoView(_control) : changed = True
				End If
				If ReferenceEquals(parent, _context.Root) Then Exit While
				current = parent
			End While
			' The caller reports RevealPending and waits for a repaint before trusting new bounds.
			If changed Then _control.Invalidate() : Return "RevealPending"
		Catch
			' Storing the error makes every later ScreenBounds call return RevealError at once.
			_constructionStatus = "RevealError"
			Return "RevealError"
		End Try
		Return String.Empty
	End Function

	''' <summary>
	''' The guard checks run in a fixed order (disposed, construction error, hidden root,
	''' explanation, missing or hidden control), and each sets Status before returning empty. Every
	''' kind then re-resolves by name, so a replaced or renamed control reports UnresolvedTarget
	''' rather than stale bounds.
	''' </summary>
	Friend Function ScreenBounds() As Rectangle
		Status = "UnresolvedTarget"
		If _disposed Then Status = "DisposedTarget" : Return Rectangle.Empty
		If _constructionStatus <> String.Empty Then Status = _constructionStatus : Return Rectangle.Empty
		If Not _context.Root.Visible Then Status = "WaitingForState" : Return Rectangle.Empty
		If _step.TargetKind = "explanation" Then Status = "Explanation" : Return Rectangle.Empty
		If _control Is Nothing OrElse _control.IsDisposed OrElse Not _control.Visible Then Status = "WaitingForState" : Return Rectangle.Empty

		Dim local As Rectangle = Rectangle.Empty
		Dim result As Rectangle = Rectangle.Empty
		Select Case _step.TargetKind
			Case "control"
				Dim owner As Control = If(_step.OwnerControl = String.Empty, _context.Root, SilaGuideTourTargets.FindControl(_context.Root, _step.OwnerControl))
				' The lookup is repeated on each call, and a different instance under the same
				' name counts as unresolved.
				If owner Is Nothing OrElse Not ReferenceEquals(SilaGuideTourTargets.FindControl(owner, TargetName()), _control) Then
					Status = "UnresolvedTarget" : Return Rectangle.Empty
				End If
				result = _control.RectangleToScreen(_control.ClientRectangle)
			Case "bar"
				If _dxPopupTarget IsNot Nothing Then
					' Popup bounds and status come straight from the helper and skip clipping and
					' reveal; only the owner identity is re-checked.
					If Not ReferenceEquals(If(_step.OwnerControl = String.Empty, _context.Root, SilaGuideTourTargets.FindControl(_context.Root, _step.OwnerControl)), _control) Then
						Status = "UnresolvedTarget" : Return Rectangle.Empty
					End If
					result = _dxPopupTarget.Bounds()
					Status = _dxPopupTarget.Status
					Return result
				End If
				If _menuTarget IsNot Nothing Then
					Dim ownerControl As Control = If(_step.OwnerControl = String.Empty, _context.Root, SilaGuideTourTargets.FindControl(_context.Root, _step.OwnerControl))
					' A ToolStrip target is valid only while the owner is still the root it
					' searched from.
					If ownerControl Is Nothing OrElse Not ReferenceEquals(ownerControl, _menuTarget.ContextSearchRoot) Then Status = "UnresolvedTarget" : Return Rectangle.Empty
					result = _menuTarget.Bounds()
					Status = _menuTarget.Status
					Return result
				End If
				Dim owner1 As Control = If(_step.OwnerControl = String.Empty, _context.Root, SilaGuideTourTargets.FindControl(_context.Root, _step.OwnerControl))
				If owner1 Is Nothing Then
					Status = "UnresolvedTarget" : Return Rectangle.Empty
				End If
				Dim bars As List(Of BarItem) = SilaGuideTourTargets.NamedBars(owner1, TargetName())
				If bars.Count <> 1 OrElse Not ReferenceEquals(bars(0), _bar) Then
					Status = If(bars.Count > 1, "AmbiguousTarget", "UnresolvedTarget")
					Return Rectangle.Empty
				End If
				' A Never-visible item returns empty while Status stays UnresolvedTarget from the
				' reset at the top.
				If _bar Is Nothing OrElse _bar.Visibility = BarItemVisibility.Never Then Return Rectangle.Empty
				Dim visibleLinks As New List(Of BarItemLink)
				' Each visible link is clipped to the owner and root, and exactly one must stay on
				' screen. For example, the same item showing on a toolbar and in an open menu
				' gives AmbiguousTarget.
				For Each link As BarItemLink In _bar.Links
					If link.Visible Then
						Dim clippedLink As Rectangle = SilaGuideTourTargets.Clip(_control, link.ScreenBounds, _context.Root)
						If Not clippedLink.IsEmpty Then visibleLinks.Add(link)
					End If
				Next
				If visibleLinks.Count <> 1 Then Status = If(visibleLinks.Count > 1, "AmbiguousTarget", "WaitingForState") : Return Rectangle.Empty
				' Remembering the link makes BarDone accept clicks only through this link.
				_link = visibleLinks(0) : result = _link.ScreenBounds
			Case "column"
				If _tree IsNot Nothing Then
					' A hidden column or hidden headers returns empty with Status left at
					' UnresolvedTarget.
					If _treeColumn Is Nothing OrElse Not _treeColumn.Visible OrElse Not _tree.OptionsView.ShowColumns Then Return Rectangle.Empty
					Dim info As DevExpress.XtraTreeList.ViewInfo.ColumnInfo = _tree.ViewInfo.ColumnsInfo(_treeColumn)
					If info IsNot Nothing Then local = info.Bounds
				Else
					If _grid Is Nothing OrElse _column Is Nothing OrElse Not _column.Visible OrElse Not _grid.OptionsView.ShowColumnHeaders Then Return Rectangle.Empty
					Dim view As GridViewInfo = TryCast(_grid.GetViewInfo(), GridViewInfo)
					If view IsNot Nothing Then
						Dim info As DevExpress.XtraGrid.Drawing.GridColumnInfoArgs = view.ColumnsInfo(_column)
						If info IsNot Nothing Then local = info.Bounds
					End If
				End If
				result = If(local.IsEmpty, Rectangle.Empty, _control.RectangleToScreen(local))
			Case "tab"
				' A cached rectangle is trusted only if a hit test at its centre still lands on
				' this page's header. For example, bounds (10, 0, 80, 24) test the point (50, 12);
				' on a mismatch the cache is cleared and a repaint is requested.
				If _page IsNot Nothing AndAlso _page.PageVisible Then _tabBounds.TryGetValue(_page, local)
				If Not local.IsEmpty Then
					Dim hit As DevExpress.XtraTab.ViewInfo.XtraTabHitInfo = _tabs.CalcHitInfo(New Point(local.Left + local.Width \ 2, local.Top + local.Height \ 2))
					If hit.HitTest <> DevExpress.XtraTab.ViewInfo.XtraTabHitTest.PageHeader OrElse Not ReferenceEquals(hit.Page, _page) Then
						_tabBounds.Clear() : _tabs.Invalidate() : local = Rectangle.Empty
					End If
				End If
				result = If(local.IsEmpty, Rectangle.Empty, _control.RectangleToScreen(local))
			Case "tile"
				Dim targetKey As String = If(_step.RowKey = String.Empty, TargetName(), _step.RowKey)
				Dim matchCount As Integer = 0
				' Counting stops at two, which is enough to report ambiguity.
				For visibleIndex As Integer = 0 To _tiles.DataRowCount - 1
					If TileKey(_tiles.GetVisibleRowHandle(visibleIndex)) = targetKey Then matchCount += 1
					If matchCount > 1 Then Exit For
				Next
				If matchCount > 1 Then Status = "AmbiguousTarget" : Return Rectangle.Empty
				' A key with no match simply finds no cached rectangle, giving WaitingForState
				' rather than an error.
				_tileBounds.TryGetValue(targetKey, local)
				If Not local.IsEmpty Then
					Dim hit As DevExpress.XtraGrid.Views.Tile.ViewInfo.TileViewHitInfo = _tiles.CalcHitInfo(New Point(local.Left + local.Width \ 2, local.Top + local.Height \ 2))
					' A tile that moved or was re-bound clears the whole cache and triggers a
					' repaint to refill it.
					If Not hit.InItem OrElse TileKey(hit.RowHandle) <> targetKey Then
						_tileBounds.Clear() : _control.Invalidate() : local = Rectangle.Empty
					End If
				End If
				result = If(local.IsEmpty, Rectangle.Empty, _control.RectangleToScreen(local))
		End Select
		' The bounds are cut to what is visible within _control and the root; an empty result
		' triggers a single reveal attempt.
		result = SilaGuideTourTargets.Clip(_control, result, _context.Root)
		If result.IsEmpty Then
			Dim revealState As String = TryRevealOffscreen()
			If revealState <> String.Empty Then
				Status = revealState
				Return Rectangle.Empty
			End If
		End If
		' Ready requires positive width and height; anything else waits.
		Status = If(result.Width > 0 AndAlso result.Height > 0, "Ready", "WaitingForState")
		Return result
	End Function

	Private Sub ObserveTab(sender As Object, e As DevExpress.XtraTab.TabHeaderCustomDrawEventArgs)
		If e.TabHeaderInfo Is Nothing Then Return
		Dim page As XtraTabPage = TryCast(e.TabHeaderInfo.Page, XtraTabPage)
		If page Is Nothing Then Return
		Dim bounds As Rectangle = e.Bounds
		' Multi-line tab controls use the header content rectangle when one is present; the latest
		' paint for a page overwrites its entry.
		If _tabs IsNot Nothing AndAlso _tabs.MultiLine = DevExpress.Utils.DefaultBoolean.True AndAlso
		   Not e.TabHeaderInfo.Content.IsEmpty Then bounds = e.TabHeaderInfo.Content
		_tabBounds(page) = bounds
	End Sub

	Private Function TileKey(rowHandle As Integer) As String
		' Reads the RowKeyField cell using invariant culture; negative handles, and a Nothing cell
		' through Convert.ToString, give an empty key.
		Return If(_tiles Is Nothing OrElse rowHandle < 0, String.Empty,
				  Convert.ToString(_tiles.GetRowCellValue(rowHandle, _step.RowKeyField), Globalization.CultureInfo.InvariantCulture))
	End Function

	Private Sub ObserveTile(sender As Object, e As DevExpress.XtraGrid.Views.Tile.TileViewItemCustomDrawEventArgs)
		Try
			Dim key As String = TileKey(e.RowHandle)
			' Tiles with an empty key are never cached, so they can never be reported as Ready.
			If key <> String.Empty Then _tileBounds(key) = e.Bounds
		Catch
			' A failure reading tile data is shown only until the next ScreenBounds call resets
			' Status.
			Status = "UnresolvedTileData"
		End Try
	End Sub

	''' <summary>
	''' Both caches are cleared and the control repainted, so the draw handlers rebuild the
	''' rectangles from current positions.
	''' </summary>
	Private Sub InvalidateBounds(sender As Object, e As EventArgs)
		_tabBounds.Clear()
		_tileBounds.Clear()
		If _control IsNot Nothing AndAlso Not _control.IsDisposed Then _control.Invalidate()
	End Sub

	Private Sub ControlDone(sender As Object, e As EventArgs)
		' Click steps complete on any click; text steps complete on Leave only if the text is not
		' blank.
		If _step.Expect <> "text" OrElse Not String.IsNullOrWhiteSpace(_control.Text) Then _done.Invoke()
	End Sub

	Private Sub BarDone(sender As Object, e As ItemClickEventArgs)
		' _link is set only by ScreenBounds, so a click must come through the link most recently
		' chosen there.
		If ReferenceEquals(e.Item, _bar) AndAlso ReferenceEquals(e.Link, _link) Then _done.Invoke()
	End Sub

	Private Sub ColumnDone(sender As Object, e As MouseEventArgs)
		If _tree IsNot Nothing Then
			Dim hit As TreeListHitInfo = _tree.CalcHitInfo(e.Location)
			' Only a click on the target tree column's header counts.
			If hit.HitInfoType = HitInfoType.Column AndAlso ReferenceEquals(hit.Column, _treeColumn) Then _done.Invoke()
			Return
		End If
		Dim gridHit As GridHitInfo = _grid.CalcHitInfo(e.Location)
		' Grid clicks count only in the column header panel on the target column.
		If gridHit.InColumnPanel AndAlso ReferenceEquals(gridHit.Column, _column) Then _done.Invoke()
	End Sub

	Private Sub TabDone(sender As Object, e As TabPageChangedEventArgs)
		If ReferenceEquals(e.Page, _page) Then _done.Invoke()
	End Sub

	Private Sub TileDone(sender As Object,
						 e As DevExpress.XtraGrid.Views.Tile.TileViewItemClickEventArgs)
		If e.Item Is Nothing Then Return
		Dim key As String = If(_step.RowKey = String.Empty, TargetName(), _step.RowKey)
		' The clicked tile's key is compared ordinally with RowKey, or with TargetName when RowKey
		' is empty.
		If String.Equals(TileKey(e.Item.RowHandle), key, StringComparison.Ordinal) Then _done.Invoke()
	End Sub
	''' <summary>
	''' Runs only once. It removes every handler Resolve could have attached, disposes the ToolStrip
	''' and popup helpers, and clears both caches; done is not invoked.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		If _disposed Then Return
		_disposed = True
		If _control IsNot Nothing Then RemoveHandler _control.Click, AddressOf ControlDone : RemoveHandler _control.Leave, AddressOf ControlDone : RemoveHandler _control.MouseUp, AddressOf ColumnDone : RemoveHandler _control.SizeChanged, AddressOf InvalidateBounds
		If _bar IsNot Nothing Then RemoveHandler _bar.ItemClick, AddressOf BarDone
		If _menuTarget IsNot Nothing Then _menuTarget.Dispose()
		If _popupOpenWitness IsNot Nothing Then _popupOpenWitness.Dispose()
		If _tabs IsNot Nothing Then RemoveHandler _tabs.CustomDrawTabHeader, AddressOf ObserveTab : RemoveHandler _tabs.SelectedPageChanged, AddressOf TabDone : RemoveHandler _tabs.SizeChanged, AddressOf InvalidateBounds
		If _tiles IsNot Nothing Then RemoveHandler _tiles.CustomDrawTile, AddressOf ObserveTile : RemoveHandler _tiles.ItemClick, AddressOf TileDone : RemoveHandler _tiles.DataSourceChanged, AddressOf InvalidateBounds
		_tabBounds.Clear()
		_tileBounds.Clear()
	End Sub
End Class
