' Resolves a path of identifier keys to one menu item inside a control tree. The first key picks a
' top-level ToolStrip or context menu, either by its Name or by the field or property that holds
' it, and each later key picks one item a level deeper. Create does the resolution once and, when
' a click is expected, hooks the item, its owning strip and the drop-downs above it, so a click
' counts only after a left press or Enter/Space while the item was displayable. Bounds and
' ItemClicked re-resolve the path on each call and must find the same objects, Bounds reports the
' item's screen rectangle through Status, and Dispose detaches what Create attached.
Imports System.Reflection
Imports System.Text.RegularExpressions

Friend NotInheritable Class VelratoGuideToolStripTarget
    Implements IDisposable

    ''' <summary>
    ''' Top of the control tree; every lookup and every containment check is made relative to it.
    ''' </summary>
    Private ReadOnly _root As Control
    ''' <summary>
    ''' Copied with ToArray, so later changes to the caller's array cannot alter resolution; element
    ''' 0 names the menu, each later element an item one level deeper.
    ''' </summary>
    Private ReadOnly _path As String()
    Private ReadOnly _target As String
    Private ReadOnly _done As Action
    Private _menu As ToolStrip
    Private _item As ToolStripItem
    ''' <summary>
    ''' Context menu's source control, captured by Bounds and checked again before a click is
    ''' accepted.
    ''' </summary>
    Private _source As Control
    ''' <summary>
    ''' Strip that received the KeyDown and ItemClicked handlers, kept so Dispose detaches from the
    ''' same instance even if the item later moves.
    ''' </summary>
    Private _keyboardOwner As ToolStrip
    Private ReadOnly _inputMenus As New List(Of ToolStripDropDown)
    ''' <summary>
    ''' True only between a qualifying press and the next click; cleared by clicks on other items,
    ''' by popups closing without an item click, and by ItemClicked itself.
    ''' </summary>
    Private _armed As Boolean
    Private _disposed As Boolean
    ''' <summary>
    ''' Set by Bounds to UnresolvedTarget, AmbiguousTarget, WaitingForState or Ready.
    ''' </summary>
    Friend Property Status As String = "UnresolvedTarget"

    Private Sub New(root As Control, path As String(), target As String, done As Action)
        _root = root : _path = path.ToArray() : _target = target : _done = done
    End Sub

    ''' <summary>
    ''' Accepts identifier-like keys only: "fileMenu" passes, while "File Menu" or "1st" fail, so a
    ''' path containing either never resolves.
    ''' </summary>
    Private Shared Function StableKey(value As String) As Boolean
        Return Not String.IsNullOrWhiteSpace(value) AndAlso Regex.IsMatch(value, "^[A-Za-z_][A-Za-z0-9_]*$")
    End Function

    ''' <summary>
    ''' Gathers (name, value) pairs for every ToolStrip or ToolStripItem held by the instance
    ''' properties and fields of each descendant, walking base types only while they stay in root's
    ''' assembly and derive from Control, so members declared by framework types are never read.
    ''' </summary>
    Private Shared Function SourceSlots(root As Control) As List(Of Tuple(Of String, Object))
        Dim slots As New List(Of Tuple(Of String, Object))()
        For Each container In SilaGuideTourTargets.Descendants(root)
            Dim currentType = container.GetType()
            While currentType IsNot Nothing AndAlso currentType.Assembly Is root.[GetType]().Assembly AndAlso
                  GetType(Control).IsAssignableFrom(currentType)
                Dim propertyFlags = BindingFlags.DeclaredOnly Or BindingFlags.Instance Or
                                    BindingFlags.Public Or BindingFlags.NonPublic
                Dim typedProperties As New List(Of Tuple(Of String, Object))()
                For Each [property] In currentType.GetProperties(propertyFlags)
                    If [property].CanRead AndAlso [property].GetIndexParameters().Length = 0 AndAlso
                       (GetType(ToolStrip).IsAssignableFrom([property].PropertyType) OrElse
                        GetType(ToolStripItem).IsAssignableFrom([property].PropertyType)) Then
                        Dim value As Object = Nothing
                        ' A throwing getter is skipped rather than aborting the whole scan.
                        Try
                            value = [property].GetValue(container, Nothing)
                        Catch
                        End Try
                        If value IsNot Nothing Then typedProperties.Add(Tuple.Create([property].Name, value))
                    End If
                Next
                slots.AddRange(typedProperties)
                Dim fieldFlags = BindingFlags.DeclaredOnly Or BindingFlags.Instance Or
                                 BindingFlags.Public Or BindingFlags.NonPublic
                For Each field In currentType.GetFields(fieldFlags)
                    If Not field.IsStatic AndAlso
                       (GetType(ToolStrip).IsAssignableFrom(field.FieldType) OrElse
                        GetType(ToolStripItem).IsAssignableFrom(field.FieldType)) Then
                        Dim value As Object = field.GetValue(container)
                        If value IsNot Nothing Then
                            ' A field is left out only when it starts with "_", carries
                            ' AccessedThroughProperty naming the rest of its name, and that
                            ' property was already recorded with the same object; so _saveItem
                            ' backing saveItem yields the single slot "saveItem".
                            If Not (field.Name.StartsWith("_", StringComparison.Ordinal) AndAlso
                                    field.GetCustomAttributes(GetType(System.Runtime.CompilerServices.AccessedThroughPropertyAttribute), False).
                                        Cast(Of System.Runtime.CompilerServices.AccessedThroughPropertyAttribute)().
                                        Any(Function(attribute) String.Equals(
                                            attribute.PropertyName, field.Name.Substring(1), StringComparison.Ordinal))) OrElse
                               Not field.Name.StartsWith("_", StringComparison.Ordinal) OrElse
                               Not typedProperties.Any(Function(slot) String.Equals(
                                   slot.Item1, field.Name.Substring(1), StringComparison.Ordinal) AndAlso
                                   ReferenceEquals(slot.Item2, value)) Then
                                slots.Add(Tuple.Create(field.Name, value))
                            End If
                        End If
                    End If
                Next
                currentType = currentType.BaseType
            End While
        Next
        Return slots
    End Function

    ''' <summary>
    ''' Distinct objects recorded under exactly this key, so one object reached through several
    ''' containers counts once.
    ''' </summary>
    Private Shared Function FieldValues(root As Control, key As String) As List(Of Object)
        Return SourceSlots(root).
            Where(Function(slot) String.Equals(slot.Item1, key, StringComparison.Ordinal)).
            Select(Function(slot) slot.Item2).Distinct().ToList()
    End Function

    ''' <summary>
    ''' Candidates are descendant strips named key, context menus named key attached to any
    ''' descendant, and strips held under key that pass NamedOrSourceField; the final filter drops
    ''' disposed strips and drop-downs owned by an item, so only top-level menus remain.
    ''' </summary>
    Private Shared Function Menus(root As Control, key As String) As List(Of ToolStrip)
        Dim matches As New List(Of ToolStrip)
        For Each container In SilaGuideTourTargets.Descendants(root)
            Dim strip = TryCast(container, ToolStrip)
            If strip IsNot Nothing AndAlso String.Equals(strip.Name, key, StringComparison.Ordinal) Then
                matches.Add(strip)
            End If
            Dim contextStrip = container.ContextMenuStrip
            If contextStrip IsNot Nothing AndAlso
               String.Equals(contextStrip.Name, key, StringComparison.Ordinal) Then matches.Add(contextStrip)
        Next
        For Each menu In FieldValues(root, key)
            Dim strip = TryCast(menu, ToolStrip)
            If strip IsNot Nothing AndAlso NamedOrSourceField(root, strip, key) Then matches.Add(strip)
        Next
        Return matches.Where(
            Function(strip) Not strip.IsDisposed AndAlso
                            (Not TypeOf strip Is ToolStripDropDown OrElse
                             DirectCast(strip, ToolStripDropDown).OwnerItem Is Nothing)).Distinct().ToList()
    End Function

    ''' <summary>
    ''' A non-blank Name decides alone: a strip named "mainMenu" matches key "mainMenu" even if held
    ''' in field "menu1", and one named "other" never matches. With a blank name the object must sit
    ''' under exactly one distinct slot name, equal to key.
    ''' </summary>
    Private Shared Function NamedOrSourceField(root As Control, value As Object, key As String) As Boolean
        Dim strip = TryCast(value, ToolStrip)
        Dim item = TryCast(value, ToolStripItem)
        Dim name = If(strip Is Nothing, If(item Is Nothing, String.Empty, item.Name), strip.Name)
        If Not String.IsNullOrWhiteSpace(name) Then Return String.Equals(name, key, StringComparison.Ordinal)
        Dim fieldNames = SourceSlots(root).Where(Function(slot) ReferenceEquals(slot.Item2, value)).
            Select(Function(slot) slot.Item1).Distinct(StringComparer.Ordinal).ToList()
        Return fieldNames.Count = 1 AndAlso String.Equals(fieldNames(0), key, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Only menu items and buttons directly in parent.Items can match; separators and other item
    ''' kinds never do.
    ''' </summary>
    Private Shared Function Items(root As Control, parent As ToolStrip, key As String) As List(Of ToolStripItem)
        Return parent.Items.Cast(Of ToolStripItem)().Where(
            Function(item) (TypeOf item Is ToolStripMenuItem OrElse TypeOf item Is ToolStripButton) AndAlso
                           NamedOrSourceField(root, item, key)).Distinct().ToList()
    End Function

    ''' <summary>
    ''' Succeeds only when every level yields exactly one match; zero matches or a broken structure
    ''' leave reason as UnresolvedTarget, several matches give AmbiguousTarget. For
    ''' {"mainMenu","fileItem","saveItem"} it needs one strip mainMenu, one fileItem whose drop-down
    ''' points back to it, then one saveItem in that drop-down.
    ''' </summary>
    Private Function ResolveIdentity(ByRef menu As ToolStrip, ByRef item As ToolStripItem,
                                     ByRef reason As String) As Boolean
        reason = "UnresolvedTarget"
        ' At least two keys are required, so a bare menu is never a target, and the separately
        ' passed target must repeat the last key.
        If _disposed OrElse _root Is Nothing OrElse _root.IsDisposed OrElse _path.Length < 2 OrElse
           _path.Any(Function(part) Not StableKey(part)) OrElse
           Not String.Equals(_target, _path.Last(), StringComparison.Ordinal) Then Return False
        Dim roots = Menus(_root, _path(0))
        If roots.Count <> 1 Then
            If roots.Count > 1 Then reason = "AmbiguousTarget"
            Return False
        End If
        menu = roots(0)
        Dim owner = menu
        For depth = 1 To _path.Length - 1
            Dim matches = Items(_root, owner, _path(depth))
            If matches.Count <> 1 Then
                If matches.Count > 1 Then reason = "AmbiguousTarget"
                Return False
            End If
            item = matches(0)
            ' The matched item must still belong to the strip it was found in.
            If item.IsDisposed OrElse Not ReferenceEquals(item.Owner, owner) Then Return False
            ' Intermediate levels must be drop-down items with a live drop-down owned by them; the
            ' last level may be any matched item.
            If depth < _path.Length - 1 Then
                Dim dropDown = TryCast(item, ToolStripDropDownItem)
                If dropDown Is Nothing OrElse Not dropDown.HasDropDownItems OrElse
                   dropDown.DropDown Is Nothing OrElse dropDown.DropDown.IsDisposed OrElse
                   Not ReferenceEquals(dropDown.DropDown.OwnerItem, dropDown) Then Return False
                owner = dropDown.DropDown
            End If
        Next
        reason = String.Empty
        Return True
    End Function

    ''' <summary>
    ''' On failure the instance is disposed, Nothing is returned, and reason keeps the value set by
    ''' ResolveIdentity; a null path becomes empty and fails the length check.
    ''' </summary>
    Friend Shared Function Create(root As Control, path As String(), target As String, expectClick As Boolean,
                                  done As Action, ByRef reason As String) As VelratoGuideToolStripTarget
        Dim result As New VelratoGuideToolStripTarget(root, If(path, Array.Empty(Of String)()), target, done)
        Dim menu As ToolStrip = Nothing, item As ToolStripItem = Nothing
        If Not result.ResolveIdentity(menu, item, reason) Then
            result.Dispose() : Return Nothing
        End If
        result._menu = menu
        result._item = item
        If expectClick Then
            ' Mouse presses are watched on the item itself, keys and clicks on sibling items on
            ' its owning strip.
            AddHandler item.MouseDown, AddressOf result.ArmMouse
            AddHandler item.Click, AddressOf result.ItemClicked
            result._keyboardOwner = item.Owner
            AddHandler result._keyboardOwner.KeyDown, AddressOf result.ArmKeyboard
            AddHandler result._keyboardOwner.ItemClicked, AddressOf result.OtherItemClicked
            ' Climbs from the item's drop-down through each OwnerItem, registering Closed on every
            ' drop-down; it stops at a non-drop-down strip, at a drop-down with no owner item
            ' (such as a context menu), or when a drop-down repeats.
            Dim owner = item.Owner
            While TypeOf owner Is ToolStripDropDown
                Dim dropDown = DirectCast(owner, ToolStripDropDown)
                If result._inputMenus.Contains(dropDown) Then Exit While
                result._inputMenus.Add(dropDown)
                AddHandler dropDown.Closed, AddressOf result.NativeMenuClosed
                If dropDown.OwnerItem Is Nothing Then Exit While
                owner = dropDown.OwnerItem.Owner
            End While
        End If
        reason = String.Empty
        Return result
    End Function

    ''' <summary>
    ''' The strip directly holding the item, which for a nested item is its submenu drop-down.
    ''' </summary>
    Friend ReadOnly Property Anchor As Control
        Get
            Return If(_item IsNot Nothing AndAlso Not _item.IsDisposed, _item.Owner, Nothing)
        End Get
    End Property

    Friend ReadOnly Property ContextSearchRoot As Control
        Get
            Return _root
        End Get
    End Property

    ''' <summary>
    ''' The anchor only while it is a visible, live drop-down; Nothing for an item on a plain strip
    ''' or in a closed submenu.
    ''' </summary>
    Friend ReadOnly Property PopupSurface As Control
        Get
            Dim popup = Anchor
            Return If(TypeOf popup Is ToolStripDropDown AndAlso popup.Visible AndAlso Not popup.IsDisposed,
                popup, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Identity must re-resolve to the objects stored at Create, so a rebuilt menu with replacement
    ''' items reports UnresolvedTarget or AmbiguousTarget instead of pointing at the new ones.
    ''' </summary>
    Friend Function Bounds() As Rectangle
        Dim menu As ToolStrip = Nothing, item As ToolStripItem = Nothing, reason As String = String.Empty
        If Not ResolveIdentity(menu, item, reason) OrElse Not ReferenceEquals(menu, _menu) OrElse
           Not ReferenceEquals(item, _item) Then
            Status = If(reason = String.Empty, "UnresolvedTarget", reason) : Return Rectangle.Empty
        End If
        ' From here on the target exists, so any early return leaves Status at WaitingForState.
        Status = "WaitingForState"
        If Not _root.Visible OrElse Not _root.Enabled OrElse Not _item.Available OrElse
           Not _item.Visible OrElse Not _item.Enabled OrElse _item.Owner Is Nothing Then Return Rectangle.Empty

        ' A context menu must have been opened from a live, enabled control inside root, and that
        ' control is remembered for ItemClicked; any other menu must itself lie inside root.
        Dim contextStrip = TryCast(_menu, ContextMenuStrip)
        If contextStrip IsNot Nothing Then
            Dim source = contextStrip.SourceControl
            If source Is Nothing OrElse source.IsDisposed OrElse Not source.Visible OrElse
               Not source.Enabled OrElse
               (Not ReferenceEquals(source, _root) AndAlso Not _root.Contains(source)) Then
                Return Rectangle.Empty
            End If
            _source = source
        ElseIf Not ReferenceEquals(_menu, _root) AndAlso Not _root.Contains(_menu) Then
            Return Rectangle.Empty
        End If

        ' Each strip from the item's owner up to _menu must be visible and enabled, as must each
        ' connecting owner item; the HashSet ends a cyclic chain.
        Dim owner = _item.Owner, path = New HashSet(Of ToolStrip)()
        While True
            If owner Is Nothing OrElse owner.IsDisposed OrElse Not owner.Visible OrElse Not owner.Enabled OrElse
               Not path.Add(owner) Then Return Rectangle.Empty
            If ReferenceEquals(owner, _menu) Then Exit While
            Dim dropDown = TryCast(owner, ToolStripDropDown)
            If dropDown Is Nothing OrElse dropDown.OwnerItem Is Nothing OrElse
               dropDown.OwnerItem.IsDisposed OrElse Not dropDown.OwnerItem.Visible OrElse
               Not dropDown.OwnerItem.Enabled Then
                Return Rectangle.Empty
            End If
            owner = dropDown.OwnerItem.Owner
        End While

        Dim parent = _item.Owner, area = _item.Bounds
        If area.Width <= 0 OrElse area.Height <= 0 Then Return Rectangle.Empty
        ' Hit test at the center: bounds (10,20,100,22) give center (60,31); if GetItemAt finds
        ' another item or none there, the item is treated as not shown.
        Dim center = New Point(area.Left + area.Width \ 2, area.Top + area.Height \ 2)
        If Not ReferenceEquals(parent.GetItemAt(center), _item) Then Return Rectangle.Empty
        ' Converted to screen coordinates, then clipped to the owner's client area and its
        ' screen's working area, so a partly visible item yields only its visible part, and Ready
        ' is set only if something remains.
        area = parent.RectangleToScreen(area)
        area = Rectangle.Intersect(area, parent.RectangleToScreen(parent.ClientRectangle))
        area = Rectangle.Intersect(area, Screen.FromControl(parent).WorkingArea)
        If Not area.IsEmpty Then Me.Status = "Ready"
        Return area
    End Function

    ''' <summary>
    ''' Any press first disarms; only a left press on an item that currently has non-empty bounds
    ''' re-arms.
    ''' </summary>
    Private Sub ArmMouse(sender As Object, e As MouseEventArgs)
        _armed = False
        If e.Button = MouseButtons.Left AndAlso Not Bounds().IsEmpty Then _armed = True
    End Sub

    ''' <summary>
    ''' Keyboard arming needs Enter or Space while the item is selected and displayable.
    ''' </summary>
    Private Sub ArmKeyboard(sender As Object, e As KeyEventArgs)
        _armed = False
        If (e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Space) AndAlso _item.Selected AndAlso
           Not Bounds().IsEmpty Then _armed = True
    End Sub

    ''' <summary>
    ''' A click on any other item of the same strip clears arming, so the target must be armed
    ''' again.
    ''' </summary>
    Private Sub OtherItemClicked(sender As Object, e As ToolStripItemClickedEventArgs)
        If Not ReferenceEquals(e.ClickedItem, _item) Then _armed = False
    End Sub

    ' Invalidate stale mouse/keyboard armament when any input-opened popup closed
    ' without selecting an item so a later unrelated action cannot forge the click.
    Private Sub NativeMenuClosed(sender As Object, e As ToolStripDropDownClosedEventArgs)
        If e.CloseReason <> ToolStripDropDownCloseReason.ItemClicked Then _armed = False
    End Sub

    ''' <summary>
    ''' Consumes the arming before checking anything, so one press invokes _done at most once, and
    ''' then repeats the identity check plus enabled, visibility and source checks.
    ''' </summary>
    Private Sub ItemClicked(sender As Object, e As EventArgs)
        If Not _armed OrElse _disposed OrElse Not ReferenceEquals(sender, _item) Then Return
        _armed = False
        Dim menu As ToolStrip = Nothing, item As ToolStripItem = Nothing, reason As String = String.Empty
        If ResolveIdentity(menu, item, reason) AndAlso ReferenceEquals(menu, _menu) AndAlso
           ReferenceEquals(item, _item) AndAlso item.Enabled AndAlso item.Available AndAlso
           Not _root.IsDisposed AndAlso _root.Visible AndAlso _root.Enabled AndAlso
           (_source Is Nothing OrElse (Not _source.IsDisposed AndAlso
            (ReferenceEquals(_source, _root) OrElse _root.Contains(_source)))) Then _done()
    End Sub

    ''' <summary>
    ''' Repeat calls return at once; it removes only the handlers Create attached and leaves the
    ''' menu and item themselves alive.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _disposed Then Return
        _disposed = True : _armed = False
        If _item IsNot Nothing Then
            RemoveHandler _item.MouseDown, AddressOf ArmMouse
            RemoveHandler _item.Click, AddressOf ItemClicked
        End If
        If _keyboardOwner IsNot Nothing Then
            RemoveHandler _keyboardOwner.KeyDown, AddressOf ArmKeyboard
            RemoveHandler _keyboardOwner.ItemClicked, AddressOf OtherItemClicked
        End If
        For Each dropDown In _inputMenus
            RemoveHandler dropDown.Closed, AddressOf NativeMenuClosed
        Next
        _inputMenus.Clear()
    End Sub
End Class
