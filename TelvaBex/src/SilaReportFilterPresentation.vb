' Runs a report's filter drawer as a sidebar docked to the left of its host. It lays out the
' quick-filter table and the drawer's table groups in columns scaled by DPI, and keeps a summary
' label and the toggle button's text in step with the editor values. The constructor hooks
' EditValueChanged on the editors of both groups to UpdateSummary. When the drawer has a parent,
' it also hooks the host's ClientSizeChanged to ApplyResponsiveLayout, which calls
' EnsureDockingOrder, ApplyQuickFilterLayout and ApplyFilterColumns in that order. While the
' drawer is open, the instance is registered as an application message filter, so a mouse press
' elsewhere on the same form closes the drawer unless it is pinned.
Imports System.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraLayout
Imports DevExpress.XtraLayout.Utils

''' <summary>
''' Implements IMessageFilter so that PreFilterMessage sees mouse presses across the whole
''' application while the drawer is open and the filter is registered.
''' </summary>
Public NotInheritable Class SilaReportFilterPresentation
    Implements IMessageFilter

    ''' <summary>
    ''' Win32 button-down message codes (left, right, middle and non-client left) that
    ''' PreFilterMessage treats as a possible click outside the drawer.
    ''' </summary>
    Private Const WmLeftButtonDown As Integer = 513
    Private Const WmRightButtonDown As Integer = 516
    Private Const WmMiddleButtonDown As Integer = 519
    Private Const WmNonClientLeftButtonDown As Integer = 161

    ''' <summary>
    ''' Sizes in 96-DPI units; ApplyResponsiveLayout multiplies both by _layoutScale before it uses
    ''' them.
    ''' </summary>
    Public Const SidebarWidth As Integer = 384
    Public Const MinimumResultsWidth As Integer = 160


    Private ReadOnly _root As LayoutControlGroup
    Private ReadOnly _advanced As LayoutControlGroup
    Private ReadOnly _summary As LabelControl
    Private ReadOnly _drawer As Control
    Private ReadOnly _toggle As SimpleButton
    Private ReadOnly _pin As CheckButton
    Private ReadOnly _drawerLayout As LayoutControl
    Private ReadOnly _searchButton As Control
    ''' <summary>
    ''' Nothing until CommitApplied first runs. After that it holds the last applied snapshot, with
    ''' Nothing stored as an empty string. UpdateSummary compares it with the current Snapshot to
    ''' flag pending changes.
    ''' </summary>
    Private _applied As String
    ''' <summary>
    ''' The flag makes sure Application.AddMessageFilter runs once per open, with one matching
    ''' RemoveMessageFilter. _owner is the form whose Disposed event was hooked so that the filter
    ''' can be removed.
    ''' </summary>
    Private _messageFilterRegistered As Boolean
    Private _owner As Form
    ''' <summary>
    ''' Re-entrancy guard, because resizing the drawer or resuming host layout can raise
    ''' ClientSizeChanged again while ApplyResponsiveLayout is still running.
    ''' </summary>
    Private _applyingResponsiveLayout As Boolean
    Private ReadOnly _layoutScale As Double
    ''' <summary>
    ''' Cached column counts. A layout pass is skipped when the requested count equals the cached
    ''' one, and RefreshLayout resets both to 0 to force a rebuild.
    ''' </summary>
    Private _drawerColumnCount As Integer
    Private _quickColumnCount As Integer
    ''' <summary>
    ''' Optional per-editor text providers. When an editor has an entry here, Describe uses the
    ''' provider's text instead of building a label and value.
    ''' </summary>
    Private ReadOnly _editorDescriptions As IDictionary(Of BaseEdit, Func(Of String))

    ''' <summary>
    ''' The pin handler runs once straight away so the accessible name and tooltip match the initial
    ''' Checked state. _layoutScale is set before AttachResponsiveLayout because every layout size
    ''' is multiplied by it.
    ''' </summary>
    Public Sub New(root As LayoutControlGroup, advanced As LayoutControlGroup, summary As LabelControl, drawer As Control, toggle As SimpleButton, pin As CheckButton, Optional drawerLayout As LayoutControl = Nothing, Optional searchButton As Control = Nothing, Optional editorDescriptions As IDictionary(Of BaseEdit, Func(Of String)) = Nothing)
        _root = root
        _advanced = advanced
        _summary = summary
        _drawer = drawer
        _toggle = toggle
        _pin = pin
        _drawerLayout = drawerLayout
        _searchButton = searchButton
        _editorDescriptions = editorDescriptions
        AddHandler _pin.CheckedChanged, AddressOf PinStateChanged
        PinStateChanged(_pin, EventArgs.Empty)
        ' Takes the largest of three factors. For example, 144 DPI gives 1.5 and a top padding of
        ' 8 gives 1, so the scale is 1.5; the value never falls below 1.
        _layoutScale = {1, DeviceDpiOf(drawer) / 96.0, drawer.Padding.Top / 8.0}.Max()
        ' Editors skips control items whose Visibility is Never, so those editors get no change
        ' handler and never appear in the summary.
        For Each editor In Editors(root)
            AddHandler editor.Item2.EditValueChanged, AddressOf FilterChanged
        Next
        For Each editor In Editors(advanced)
            AddHandler editor.Item2.EditValueChanged, AddressOf FilterChanged
        Next
        AttachResponsiveLayout()
        UpdateSummary()
    End Sub

    Public ReadOnly Property IsSidebarMode As Boolean
        Get
            Return True
        End Get
    End Property

    Private Sub AttachResponsiveLayout()
        ' When the drawer has no parent yet, no resize handler is attached and no layout is
        ' applied; a later ApplyResponsiveLayout or RefreshLayout call is needed.
        Dim host = _drawer.Parent
        If host IsNot Nothing Then
            AddHandler host.ClientSizeChanged, AddressOf HostClientSizeChanged
            ApplyResponsiveLayout()
        End If
    End Sub

    Private Sub HostClientSizeChanged(sender As Object, e As EventArgs)
        ApplyResponsiveLayout()
    End Sub

    ''' <summary>
    ''' Gives the drawer the scaled sidebar width, capped so the results area keeps its scaled
    ''' minimum. With scale 1 and no padding, a host 1000 wide gives min(384, 840) = 384. A host 500
    ''' wide gives 340, and anything narrower than 160 gives 0.
    ''' </summary>
    Public Sub ApplyResponsiveLayout()
        Dim host = _drawer.Parent
        If host Is Nothing OrElse host.IsDisposed OrElse _applyingResponsiveLayout Then Return
        _applyingResponsiveLayout = True
        host.SuspendLayout()
        Try
            ' EnsureDockingOrder runs before the Dock is set. WinForms docks controls in reverse
            ' z-order, so the drawer must be behind any Fill sibling to claim the left edge first.
            EnsureDockingOrder(host)
            ApplyQuickFilterLayout(host.ClientSize.Width)
            If _drawer.Dock <> DockStyle.Left Then _drawer.Dock = DockStyle.Left
            Dim maxDrawerWidth = Math.Max(0, host.ClientSize.Width - host.Padding.Horizontal - CInt(Math.Ceiling(MinimumResultsWidth * _layoutScale)))
            Dim drawerWidth = Math.Min(CInt(Math.Ceiling(SidebarWidth * _layoutScale)), maxDrawerWidth)
            If _drawer.Width <> drawerWidth Then _drawer.Width = drawerWidth
            ' The drawer always uses one column here, so after the first pass ApplyFilterColumns
            ' returns early until RefreshLayout clears its cache.
            Dim drawerColumns = 1
            ApplyFilterColumns(drawerColumns)
        Finally
            ' ResumeLayout(True) applies the queued layout. The guard is cleared in Finally so
            ' that an exception cannot block every later resize.
            host.ResumeLayout(True)
            _applyingResponsiveLayout = False
        End Try
    End Sub

    ''' <summary>
    ''' Finds the item named ReportQuickFilters among _root's items; if several match, the last one
    ''' wins. A wide host gets one column per item (at least 2), plus one more when the layout
    ''' control's Tag holds a positive width; a narrow host gets 2. For example, with 3 items and
    ''' scale 1, a width of 1000 gives 3 columns in 1 row, and a width of 800 gives 2 columns in
    ''' ceil(3/2) = 2 rows.
    ''' </summary>
    Private Sub ApplyQuickFilterLayout(availableWidth As Integer)
        Dim layoutControl = TryCast(_root.Owner, LayoutControl)
        If layoutControl Is Nothing Then Return
        Dim quickGroup As LayoutControlGroup = Nothing
        For Each item As BaseLayoutItem In _root.Items
            If item.Name = "ReportQuickFilters" Then quickGroup = TryCast(item, LayoutControlGroup)
        Next
        If quickGroup Is Nothing Then Return

        Dim filterCount = Math.Max(2, quickGroup.Items.Count)
        Dim baseColumns = filterCount
        Dim balanced = availableWidth >= CInt(900 * _layoutScale)
        Dim runtimeActionWidth As Integer = 0
        ' The Tag is read only when the host is wide. It must parse as a positive integer, and
        ' that number becomes the unscaled width of each runtime action column.
        Dim hasRuntimeActions = balanced AndAlso Integer.TryParse(TryCast(layoutControl.Tag, String), runtimeActionWidth) AndAlso runtimeActionWidth > 0
        Dim columns = If(balanced, baseColumns + If(hasRuntimeActions, 1, 0), 2)
        ' The cached count makes repeated resizes at the same column count cost nothing;
        ' RefreshLayout resets it to force a rebuild.
        If columns = _quickColumnCount Then Return
        Dim toggleInGroup = quickGroup.Items.OfType(Of LayoutControlItem)().Any(Function(item) item.Control Is _toggle)
        layoutControl.BeginUpdate()
        Try
            quickGroup.OptionsTableLayoutGroup.ColumnDefinitions.Clear()
            quickGroup.OptionsTableLayoutGroup.RowDefinitions.Clear()
            ' Column layout: a fixed 140-wide column for the toggle if the group contains it, then
            ' one column that takes the remaining width, then one fixed column per non-toggle
            ' item. With n items this gives n+1 columns, which matches the columns value.
            If hasRuntimeActions Then
                If toggleInGroup Then AddQuickColumn(quickGroup, SizeType.Absolute, 140 * _layoutScale)
                AddQuickColumn(quickGroup, SizeType.Percent, 100)
                For index = 1 To quickGroup.Items.Count - If(toggleInGroup, 1, 0)
                    AddQuickColumn(quickGroup, SizeType.Absolute, runtimeActionWidth * _layoutScale)
                Next
            ElseIf columns = baseColumns AndAlso columns > 2 AndAlso toggleInGroup Then
                Dim toggleColumn As New ColumnDefinition With {.SizeType = SizeType.Absolute}
                quickGroup.OptionsTableLayoutGroup.ColumnDefinitions.Add(toggleColumn)
                toggleColumn.Width = 140 * _layoutScale
                For index = 0 To columns - 2
                    quickGroup.OptionsTableLayoutGroup.ColumnDefinitions.Add(New ColumnDefinition With {.SizeType = SizeType.Percent, .Width = 100 / (columns - 1)})
                Next
            ElseIf columns = baseColumns AndAlso columns > 2 Then
                For index = 0 To columns - 1
                    quickGroup.OptionsTableLayoutGroup.ColumnDefinitions.Add(New ColumnDefinition With {.SizeType = SizeType.Percent, .Width = 100 / columns})
                Next
            Else
                For index = 0 To 1
                    quickGroup.OptionsTableLayoutGroup.ColumnDefinitions.Add(New ColumnDefinition With {.SizeType = SizeType.Percent, .Width = 50})
                Next
            End If

            Dim rows = CInt(Math.Ceiling(filterCount / columns))
            For row = 0 To rows - 1
                Dim rowDefinition As New RowDefinition With {.SizeType = SizeType.Absolute}
                quickGroup.OptionsTableLayoutGroup.RowDefinitions.Add(rowDefinition)
                rowDefinition.Height = 32 * _layoutScale
            Next

            Dim itemIndex As Integer = 0
            For Each layoutItem As BaseLayoutItem In quickGroup.Items
                Dim balanceGroup = TryCast(layoutItem, LayoutControlGroup)
                If balanceGroup IsNot Nothing AndAlso balanceGroup.Name = "ReportBalanceCondition" Then NormalizeBalanceCondition(balanceGroup)
                layoutItem.OptionsTableLayoutItem.RowSpan = 1
                layoutItem.OptionsTableLayoutItem.ColumnSpan = 1
                ' Items are placed row by row, with the column index mirrored so the first item
                ' lands in the rightmost column. When runtime actions exist, the toggle is pinned
                ' to column 0.
                layoutItem.OptionsTableLayoutItem.RowIndex = itemIndex \ columns
                Dim quickControlItem = TryCast(layoutItem, LayoutControlItem)
                Dim isToggle = quickControlItem IsNot Nothing AndAlso quickControlItem.Control Is _toggle
                layoutItem.OptionsTableLayoutItem.ColumnIndex = If(hasRuntimeActions AndAlso isToggle, 0, columns - 1 - (itemIndex Mod columns))
                itemIndex += 1
            Next

            ' Assumes _root already has a row 0. With 2 rows at scale 1, the root row becomes 68
            ' high and the layout control 96 high, which leaves 32 for the rest of the control.
            _root.OptionsTableLayoutGroup.RowDefinitions(0).Height = (rows * 32 + 4) * _layoutScale
            layoutControl.Height = CInt(Math.Ceiling(((rows * 32) + 32) * _layoutScale))
            ' The cache is updated only after every definition and placement has succeeded, so a
            ' failed pass is retried on the next call.
            _quickColumnCount = columns
        Finally
            layoutControl.EndUpdate()
        End Try
        Dim host = TryCast(layoutControl.Parent, Control)
        If host Is Nothing OrElse host.IsDisposed Then Return
        ' BeginInvoke needs a window handle. When the handle exists, the host relayout is queued
        ' until after the current message; otherwise it runs at once.
        If host.IsHandleCreated Then
            host.BeginInvoke(New MethodInvoker(Sub()
                                                   If Not host.IsDisposed Then host.PerformLayout()
                                               End Sub))
        Else
            host.PerformLayout()
        End If
    End Sub

    ''' <summary>
    ''' Used by the runtime-action branch to add a column of the given size type and width.
    ''' </summary>
    Private Shared Sub AddQuickColumn(group As LayoutControlGroup, sizeType As SizeType, width As Double)
        Dim definition As New ColumnDefinition With {.SizeType = sizeType}
        group.OptionsTableLayoutGroup.ColumnDefinitions.Add(definition)
        definition.Width = width
    End Sub

    ''' <summary>
    ''' Acts only when the group has the item ReportLayoutTxtItemMelsavel and exactly two columns.
    ''' The second column's width is 96 times the scale plus the text item's horizontal padding.
    ''' Every row and item is locked to the scaled 32 height, and the text item is also locked to
    ''' that width.
    ''' </summary>
    Private Sub NormalizeBalanceCondition(group As LayoutControlGroup)
        Dim rowHeight = CInt(Math.Ceiling(32 * _layoutScale))
        Dim baseConditionWidth = CInt(Math.Ceiling(96 * _layoutScale))
        Dim textItem = TryCast(group.Items.FindByName("ReportLayoutTxtItemMelsavel"), LayoutControlItem)
        If textItem Is Nothing OrElse group.OptionsTableLayoutGroup.ColumnDefinitions.Count <> 2 Then Return
        Dim textWidth = baseConditionWidth + textItem.Padding.Left + textItem.Padding.Right
        group.OptionsTableLayoutGroup.ColumnDefinitions(1).Width = textWidth
        For Each row As RowDefinition In group.OptionsTableLayoutGroup.RowDefinitions
            row.Height = rowHeight
        Next
        For Each item As LayoutControlItem In group.Items
            item.SizeConstraintsType = SizeConstraintsType.Custom
            item.MinSize = New Size(If(item Is textItem, textWidth, 80), rowHeight)
            item.MaxSize = New Size(If(item Is textItem, textWidth, 0), rowHeight)
        Next
    End Sub

    ''' <summary>
    ''' Reflows three kinds of content. Table groups directly under the drawer root and any nested
    ''' ReportExpiryLayout use the requested column count. The activity and industry layouts always
    ''' use one column with fixed rows, and their hosting tab item's height is locked to fit.
    ''' </summary>
    Private Sub ApplyFilterColumns(columns As Integer)
        If _drawerLayout Is Nothing OrElse _drawerLayout.IsDisposed Then Return
        Dim rootGroup = _drawerLayout.Root
        If rootGroup Is Nothing OrElse _drawerColumnCount = columns Then Return
        _drawerLayout.BeginUpdate()
        Try
            For Each item As BaseLayoutItem In rootGroup.Items
                Dim group = TryCast(item, LayoutControlGroup)
                If group IsNot Nothing AndAlso group.LayoutMode = LayoutMode.Table Then ReflowFilterGroup(group, columns)
            Next

            For Each tabControl In _drawerLayout.Controls.Find("ReportExpiryLayout", True)
                Dim expiryLayout = TryCast(tabControl, LayoutControl)
                If expiryLayout IsNot Nothing Then ReflowFilterGroup(expiryLayout.Root, columns)
            Next

            ' Several layouts can sit in pages of the same tab control. The dictionary keeps the
            ' largest minimum height per host item, so the tallest page decides the height.
            Dim activityMinimums As New Dictionary(Of LayoutControlItem, Integer)
            For Each tabName In {"ReportActivityLayout", "ReportIndustryGlassLayout", "ReportIndustryCarLayout"}
                For Each tabControl In _drawerLayout.Controls.Find(tabName, True)
                    Dim editorLayout = TryCast(tabControl, LayoutControl)
                    If editorLayout Is Nothing Then Continue For
                    editorLayout.BeginUpdate()
                    Try
                        ReflowFilterGroup(editorLayout.Root, 1)
                        Dim rowDefinitions = editorLayout.Root.OptionsTableLayoutGroup.RowDefinitions
                        ' The row count is read before the 100 percent filler row is added, so the
                        ' filler does not count toward the minimum height.
                        Dim rowCount = rowDefinitions.Count
                        For Each definition As RowDefinition In rowDefinitions
                            definition.SizeType = SizeType.Absolute
                            definition.Height = 34 * _layoutScale
                        Next
                        rowDefinitions.Add(New RowDefinition With {.SizeType = SizeType.Percent, .Height = 100})
                        ' When the layout sits in an XtraTabPage, the code steps up to the tab
                        ' control and allows 40 for the tab headers; otherwise it allows 8. For
                        ' example, 5 rows at scale 1 in a tab page need (5*34 + 40) = 210, plus
                        ' the root's vertical padding.
                        Dim tabPage = editorLayout.Parent
                        Dim tabHeaderHeight = 8
                        If TypeOf tabPage Is DevExpress.XtraTab.XtraTabPage Then
                            tabPage = tabPage.Parent
                            tabHeaderHeight = 40
                        End If
                        Dim hostItem = _drawerLayout.GetItemByControl(tabPage)
                        If hostItem IsNot Nothing Then
                            Dim minHeight = CInt(Math.Ceiling(((rowCount * 34) + tabHeaderHeight) * _layoutScale)) + editorLayout.Root.Padding.Top + editorLayout.Root.Padding.Bottom
                            If Not activityMinimums.ContainsKey(hostItem) OrElse activityMinimums(hostItem) < minHeight Then activityMinimums(hostItem) = minHeight
                        End If
                    Finally
                        editorLayout.EndUpdate()
                    End Try
                Next
            Next

            ' Setting the minimum and maximum to the same height fixes each host item's height.
            For Each minimum In activityMinimums
                minimum.Key.SizeConstraintsType = SizeConstraintsType.Custom
                minimum.Key.MinSize = New Size(80, minimum.Value)
                minimum.Key.MaxSize = New Size(0, minimum.Value)
            Next
            _drawerColumnCount = columns
        Finally
            _drawerLayout.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Places items greedily, row by row. Simple labels and controls that are neither editors nor
    ''' buttons take a full row. The named date and search controls move to a new row when they
    ''' would fall in the last column. Column indexes are mirrored. For example, with 2 columns the
    ''' sequence edit, edit, label, edit is placed at (0,1), (0,0), (1,0 spanning 2) and (2,1),
    ''' which makes 3 rows.
    ''' </summary>
    Private Sub ReflowFilterGroup(group As LayoutControlGroup, columns As Integer)
        Dim tableGroup = group.OptionsTableLayoutGroup
        ' An empty group keeps its existing definitions untouched.
        If group.Items.Count = 0 Then Return
        tableGroup.ColumnDefinitions.Clear()
        For column = 0 To columns - 1
            tableGroup.ColumnDefinitions.Add(New ColumnDefinition With {.SizeType = SizeType.Percent, .Width = 100 / columns})
        Next

        Dim placements As New List(Of Tuple(Of BaseLayoutItem, Integer, Integer, Integer))
        Dim currentRow = 0, currentColumn = 0
        For Each item As BaseLayoutItem In group.Items
            Dim controlItem = TryCast(item, LayoutControlItem)
            If controlItem IsNot Nothing AndAlso controlItem.Control IsNot Nothing AndAlso (controlItem.Control.Name = "FromDateSada" OrElse controlItem.Control.Name = "FromSlahiaDate" OrElse controlItem.Control.Name = "EstehqaqSearch") AndAlso columns > 1 AndAlso currentColumn = columns - 1 Then
                currentRow += 1
                currentColumn = 0
            End If
            Dim fullWidth = TypeOf item Is SimpleLabelItem OrElse (controlItem IsNot Nothing AndAlso controlItem.Control IsNot Nothing AndAlso Not TypeOf controlItem.Control Is BaseEdit AndAlso Not TypeOf controlItem.Control Is SimpleButton)
            If fullWidth AndAlso currentColumn > 0 Then
                currentRow += 1
                currentColumn = 0
            End If
            Dim columnSpan = If(fullWidth, columns, 1)
            placements.Add(Tuple.Create(Of BaseLayoutItem, Integer, Integer, Integer)(item, currentRow, columns - currentColumn - columnSpan, columnSpan))
            currentColumn += If(fullWidth, columns, 1)
            If currentColumn >= columns Then
                currentRow += 1
                currentColumn = 0
            End If
        Next

        tableGroup.RowDefinitions.Clear()
        ' One row for each completed row, plus one when the last row is partly filled.
        For row = 0 To currentRow + If(currentColumn > 0, 0, -1)
            tableGroup.RowDefinitions.Add(New RowDefinition With {.SizeType = SizeType.AutoSize, .Height = 34 * _layoutScale})
        Next
        For Each placement In placements
            Dim layoutItem = placement.Item1
            layoutItem.OptionsTableLayoutItem.RowSpan = 1
            layoutItem.OptionsTableLayoutItem.ColumnSpan = placement.Item4
            layoutItem.OptionsTableLayoutItem.RowIndex = placement.Item2
            layoutItem.OptionsTableLayoutItem.ColumnIndex = placement.Item3
        Next
    End Sub

    ''' <summary>
    ''' Controls later in the collection are docked first. When a Fill sibling comes after the
    ''' drawer, SendToBack moves the drawer to the end of the collection, so it takes the left edge
    ''' before the Fill control takes the rest.
    ''' </summary>
    Private Sub EnsureDockingOrder(host As Control)
        Dim drawerIndex = host.Controls.IndexOf(_drawer)
        If drawerIndex < 0 Then Return
        For controlIndex = 0 To host.Controls.Count - 1
            Dim control = host.Controls(controlIndex)
            If control IsNot _drawer AndAlso control.Dock = DockStyle.Fill AndAlso controlIndex > drawerIndex Then
                _drawer.SendToBack()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clearing both caches makes the next pass rebuild both the quick-filter layout and the drawer
    ''' layout, even at unchanged widths.
    ''' </summary>
    Public Sub RefreshLayout()
        _drawerColumnCount = 0
        _quickColumnCount = 0
        ApplyResponsiveLayout()
    End Sub

    ''' <summary>
    ''' Describes the quick filters and then the advanced ones. UpdateSummary compares this exact
    ''' text, ordinally, with the last CommitApplied value.
    ''' </summary>
    Public Function Snapshot() As String
        Dim values = Describe(_root)
        values.AddRange(Describe(_advanced))
        Return String.Join("  |  ", values)
    End Function

    ''' <summary>
    ''' Layout runs before the drawer is shown so that it appears at its final width. The
    ''' outside-click filter is registered only while the drawer is open.
    ''' </summary>
    Public Sub ToggleDrawer()
        If TryCloseDrawer() Then Return
        ApplyResponsiveLayout()
        _drawer.Visible = True
        RegisterOutsideClickFilter()
        UpdateSummary()
    End Sub

    ''' <summary>
    ''' Returns False and does nothing when the drawer is already hidden. Focus moves to the toggle
    ''' so it does not stay on a control inside the hidden drawer.
    ''' </summary>
    Public Function TryCloseDrawer() As Boolean
        If Not _drawer.Visible Then Return False
        _drawer.Visible = False
        UnregisterOutsideClickFilter()
        _toggle.Select()
        UpdateSummary()
        Return True
    End Function

    ''' <summary>
    ''' A null snapshot is stored as empty, so the summary then shows the all-results text instead
    ''' of the initial prompt.
    ''' </summary>
    Public Sub CommitApplied(snapshot As String)
        _applied = If(snapshot, String.Empty)
        UpdateSummary()
    End Sub

    ''' <summary>
    ''' Registers only when the drawer belongs to a live form. The Disposed hook removes the filter
    ''' if the form closes while the drawer is still open.
    ''' </summary>
    Private Sub RegisterOutsideClickFilter()
        If _messageFilterRegistered Then Return
        _owner = _drawer.FindForm()
        If _owner Is Nothing OrElse _owner.IsDisposed Then Return
        AddHandler _owner.Disposed, AddressOf OwnerDisposed
        Application.AddMessageFilter(Me)
        _messageFilterRegistered = True
    End Sub

    Private Sub UnregisterOutsideClickFilter()
        If Not _messageFilterRegistered Then Return
        Application.RemoveMessageFilter(Me)
        _messageFilterRegistered = False
        If _owner IsNot Nothing Then RemoveHandler _owner.Disposed, AddressOf OwnerDisposed
        _owner = Nothing
    End Sub

    Private Sub OwnerDisposed(sender As Object, e As EventArgs)
        UnregisterOutsideClickFilter()
    End Sub

    ''' <summary>
    ''' Never consumes the message; it always returns False, so the click still reaches its target.
    ''' AndAlso binds tighter than OrElse, so the four message tests form one condition. The drawer
    ''' closes on a button press on the same form that lands outside the drawer, the toggle and the
    ''' search button, and only while no popup editor inside the drawer is open.
    ''' </summary>
    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        If Not _drawer.Visible OrElse _pin.Checked OrElse m.Msg <> WmLeftButtonDown AndAlso m.Msg <> WmRightButtonDown AndAlso m.Msg <> WmMiddleButtonDown AndAlso m.Msg <> WmNonClientLeftButtonDown Then Return False
        Dim target = Control.FromChildHandle(m.HWnd)
        If target Is Nothing OrElse _owner Is Nothing OrElse target.FindForm() IsNot _owner Then Return False
        If IsWithin(target, _drawer) OrElse IsWithin(target, _toggle) OrElse IsWithin(target, _searchButton) OrElse HasOpenEditorPopup(_drawer) Then Return False
        TryCloseDrawer()
        Return False
    End Function

    Private Shared Function IsWithin(target As Control, container As Control) As Boolean
        ' Returns False when the container is Nothing, so a missing search button simply never
        ' matches.
        Return container IsNot Nothing AndAlso (target Is container OrElse container.Contains(target))
    End Function

    ''' <summary>
    ''' Searches the whole control tree depth-first and stops at the first popup editor whose popup
    ''' is open.
    ''' </summary>
    Private Shared Function HasOpenEditorPopup(parent As Control) As Boolean
        For Each child As Control In parent.Controls
            Dim popupEdit = TryCast(child, PopupBaseEdit)
            If popupEdit IsNot Nothing AndAlso popupEdit.IsPopupOpen Then Return True
            If child.HasChildren AndAlso HasOpenEditorPopup(child) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Disables the given controls and returns a lease whose Dispose restores each one's previous
    ''' Enabled state, which suits a Using block around a long operation.
    ''' </summary>
    Public Shared Function SuspendInputs(ParamArray controls As Control()) As IDisposable
        Return New InputLease(controls)
    End Function

    Private Sub FilterChanged(sender As Object, e As EventArgs)
        UpdateSummary()
    End Sub

    Private Sub PinStateChanged(sender As Object, e As EventArgs)
        ' Sets the accessible name and tooltip to the texts for the pinned or unpinned state.
        _pin.AccessibleName = If(_pin.Checked, "إلغاء تثبيت لوحة الفلاتر", "تثبيت لوحة الفلاتر")
        _pin.ToolTip = If(_pin.Checked, "إلغاء التثبيت للسماح بإغلاق اللوحة عند النقر خارجها", "إبقاء لوحة الفلاتر مفتوحة عند النقر خارجها")
    End Sub

    ''' <summary>
    ''' The summary has three states: before any commit it shows a prompt; an empty commit shows the
    ''' all-results text; otherwise it shows the applied text. A prefix is added when the current
    ''' snapshot differs. The toggle's count and tooltip list only the advanced group's active
    ''' filters.
    ''' </summary>
    Private Sub UpdateSummary()
        Dim activeFilters = Describe(_advanced)
        Dim currentSnapshot = Snapshot()
        Dim hasPendingChanges = _applied IsNot Nothing AndAlso Not String.Equals(_applied, currentSnapshot, StringComparison.Ordinal)

        _summary.Text = If(_applied Is Nothing, "حدد الفلاتر ثم اضغط بحث", "المطبق: " & If(_applied = "", "كل النتائج المسموح بها", _applied))
        If hasPendingChanges Then _summary.Text = "تغييرات غير مطبقة — " & _summary.Text
        If SilaBranchMode.IsBranchDatabase Then _summary.Text &= SilaBranchMode.ReportRemark(_drawer.FindForm())
        _summary.ToolTip = _summary.Text

        _toggle.Text = If(_drawer.Visible, "إخفاء الفلاتر", If(activeFilters.Count = 0, "الفلاتر", "الفلاتر (" & activeFilters.Count.ToString() & ")"))
        _toggle.ToolTip = (If(_drawer.Visible, "إغلاق لوحة الفلاتر", "فتح لوحة الفلاتر")) & If(activeFilters.Count = 0, "", vbCrLf & String.Join(vbCrLf, activeFilters))
    End Sub

    ''' <summary>
    ''' The order of the tests matters. A description provider wins, and blank text from it is
    ''' dropped. Unchecked checks or switches, null or DBNull values, empty or "0" text, and a combo
    ''' at index 0 whose text contains one of two words are all skipped. The label is the item text
    ''' without trailing colons, or the editor tooltip when that is empty. For example, "Branch:"
    ''' and "North" give "Branch: North".
    ''' </summary>
    Private Function Describe(group As LayoutControlGroup) As List(Of String)
        Dim values As New List(Of String)
        For Each editor In Editors(group)
            Dim edit = editor.Item2
            Dim descriptionProvider As Func(Of String) = Nothing
            If _editorDescriptions IsNot Nothing AndAlso _editorDescriptions.TryGetValue(edit, descriptionProvider) Then
                Dim descriptionText = descriptionProvider.Invoke()
                If Not String.IsNullOrWhiteSpace(descriptionText) Then values.Add(descriptionText)
                Continue For
            End If
            If TypeOf edit Is CheckEdit AndAlso Not DirectCast(edit, CheckEdit).Checked Then Continue For
            If TypeOf edit Is ToggleSwitch AndAlso Not DirectCast(edit, ToggleSwitch).IsOn Then Continue For
            If edit.EditValue Is Nothing OrElse Convert.IsDBNull(edit.EditValue) Then Continue For
            Dim text = edit.Text.Trim()
            If text = "" OrElse text = "0" Then Continue For
            ' A character is stripped before the word test, so a stretched spelling of those words
            ' still matches.
            Dim normalizedText = text.Replace("ـ", "")
            If TypeOf edit Is ComboBoxEdit AndAlso DirectCast(edit, ComboBoxEdit).SelectedIndex = 0 AndAlso (normalizedText.Contains("كل") OrElse normalizedText.Contains("جميع")) Then Continue For
            Dim label = editor.Item1.Trim().TrimEnd(":"c).Trim()
            If label = "" Then label = edit.ToolTip.Trim().TrimEnd(":"c)
            If TypeOf edit Is CheckEdit OrElse TypeOf edit Is ToggleSwitch Then text = "نعم"
            values.Add(label & ": " & text)
        Next
        Return values
    End Function

    Private NotInheritable Class InputLease
        Implements IDisposable

        ''' <summary>
        ''' Maps each control to its Enabled value before suspension. Null, disposed and repeated
        ''' controls are skipped when the lease is built, so each control is recorded once.
        ''' </summary>
        Private ReadOnly _states As New Dictionary(Of Control, Boolean)

        Public Sub New(controls As Control())
            For Each control In controls.Where(Function(item) item IsNot Nothing AndAlso Not item.IsDisposed AndAlso Not _states.ContainsKey(item))
                _states.Add(control, control.Enabled)
                control.Enabled = False
            Next
        End Sub

        ''' <summary>
        ''' Controls disposed in the meantime are left alone. Clearing the map makes a second
        ''' Dispose do nothing.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            For Each state In _states
                If Not state.Key.IsDisposed Then state.Key.Enabled = state.Value
            Next
            _states.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' Recurses into nested groups. Control items with Visibility Never are skipped, but a group is
    ''' walked whatever its visibility. A directly hosted editor is paired with its item text;
    ''' editors inside a container control are paired with their own ToolTip.
    ''' </summary>
    Private Shared Iterator Function Editors(group As LayoutControlGroup) As IEnumerable(Of Tuple(Of String, BaseEdit))
        For Each item As BaseLayoutItem In group.Items
            If TypeOf item Is LayoutControlGroup Then
                For Each child In Editors(DirectCast(item, LayoutControlGroup))
                    Yield child
                Next
            ElseIf TypeOf item Is LayoutControlItem Then
                Dim controlItem = DirectCast(item, LayoutControlItem)
                If controlItem.Visibility = LayoutVisibility.Never Then Continue For
                If TypeOf controlItem.Control Is BaseEdit Then
                    Yield Tuple.Create(controlItem.Text, DirectCast(controlItem.Control, BaseEdit))
                ElseIf controlItem.Control IsNot Nothing Then
                    For Each edit In ChildEditors(controlItem.Control)
                        Yield Tuple.Create(edit.ToolTip, edit)
                    Next
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Stops descending at the first editor on each branch, so controls inside an editor are never
    ''' yielded.
    ''' </summary>
    Private Shared Iterator Function ChildEditors(parent As Control) As IEnumerable(Of BaseEdit)
        For Each child As Control In parent.Controls
            If TypeOf child Is BaseEdit Then
                Yield DirectCast(child, BaseEdit)
            Else
                For Each edit In ChildEditors(child)
                    Yield edit
                Next
            End If
        Next
    End Function
End Class
